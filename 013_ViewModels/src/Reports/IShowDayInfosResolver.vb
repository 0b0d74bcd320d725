' Boolean report option for whether day information is shown.
Namespace Reports
Public Interface IShowDayInfosResolver

    ReadOnly Property ShowDayInfos As Boolean

End Interface
End Namespace
