' Holds one planned day for an employment, with optional start and end times. It also carries
' display names for the activity, business, department and workplace, plus the activity color.
Namespace EmployeePortal
Public Class Plan
    Property PlanUID As Guid
    Property Day As Date
    Property EmploymentUID As Guid
    Property PlanEnd As Nullable(Of Date)
    Property PlanStart As Nullable(Of Date)

#Region "Additionals"
    Property ActivityColor As Integer
    Property ActivityName As String
    Property BusinessName As String
    Property DepartmentName As String
    Property WorkplaceName As String
#End Region

End Class
End Namespace
