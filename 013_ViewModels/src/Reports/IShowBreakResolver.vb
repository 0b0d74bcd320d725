' Boolean report option for whether breaks are shown.
Namespace Reports
Public Interface IShowBreakResolver

    ReadOnly Property ShowBreak As Boolean

End Interface
End Namespace
