' Carries an employment id paired with a plan id.
Namespace Employees.Search
    Public Class TakeOverPlanData
        Public Property EmploymentId As Guid
        Public Property PlanId As Guid
    End Class
End Namespace
