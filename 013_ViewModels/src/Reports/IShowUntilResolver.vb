' Boolean report option for whether the until time is shown.
Namespace Reports
Public Interface IShowUntilResolver

    ReadOnly Property ShowUntilTime As Boolean

End Interface
End Namespace
