' Holds one department's plan count and its guests-per-plan ratio text, set by PlanSummariesCache.
Namespace EventManagement.Demands
Public Class ServiceQuoteSummary

#Region "Properties"

    Public Property DepartmentId As Guid

    Public Property DepartmentColor As Integer

    Public Property DepartmentName As String

    Public Property DepartmentSortId As Integer

    Public Property PlanCount As Integer

    Public Property Quote As String

#End Region

End Class
End Namespace
