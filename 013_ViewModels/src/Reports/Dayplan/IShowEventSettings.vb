' Dayplan report settings: which event Guids to use and whether events and plans are displayed.
Namespace Reports.Dayplan
Public Interface IShowEventSettings

    ReadOnly Property Events As IEnumerable(Of Guid)

    ReadOnly Property DisplayEvents As Boolean

    ReadOnly Property DisplayPlans As Boolean

End Interface
End Namespace
