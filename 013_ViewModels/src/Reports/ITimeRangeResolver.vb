' Report time range: a FilterTimeSpans span, a FilterTimeSpanActualities value, and explicit start
' and end dates. Both dates are non-nullable Date values.
Imports HumanResourcesEnums

Namespace Reports
Public Interface ITimeRangeResolver

    ReadOnly Property FilterSpan() As FilterTimeSpans

    ReadOnly Property FilterTimes() As FilterTimeSpanActualities

    ReadOnly Property StartDate() As Date

    ReadOnly Property EndDate() As Date

End Interface
End Namespace
