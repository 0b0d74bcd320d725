' Report setting that says whether stamp times are shown.
Namespace Reports.DayTimes
Public Interface IShowStamptimesSettingsResolver

    ReadOnly Property ShowStamptimes As Boolean

End Interface
End Namespace
