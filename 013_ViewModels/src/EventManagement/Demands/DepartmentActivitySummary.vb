' Totals for one department and activity pair, as filled by PlanSummariesCache: plan count, net
' planned hours and distinct planned employments.
Namespace EventManagement.Demands
Public Class DepartmentActivitySummary

    Public Property ActivityId As Guid

    Public Property ActivityColor As Integer

    Public Property ActivityName As String

    Public Property ActivitySortId As Integer

    Public Property DepartmentId As Guid

    Public Property DepartmentColor As Integer

    Public Property DepartmentName As String

    Public Property DepartmentSortId As Integer

    ''' <summary>
    ''' Guid.Empty is never added here by PlanSummariesCache, so unassigned plans raise Plans but
    ''' not Employments.
    ''' </summary>
    Public Property EmploymentIds As New HashSet(Of Guid)

    Public ReadOnly Property Employments As Integer
        Get
            Return EmploymentIds.Count
        End Get
    End Property

    Public Property Plans As Integer

    Public Property PlannedHours As Double

End Class
End Namespace
