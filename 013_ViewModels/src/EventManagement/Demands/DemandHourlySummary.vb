' One 30-minute slot starting at Time, with counts of covering plans and worktimes.
Namespace EventManagement.Demands
Public Class DemandHourlySummary

    Public Property Time As Date

    Public Property Planned As Integer

    Public Property PlannedEmployments As Integer

    Public Property Worked As Integer

End Class
End Namespace
