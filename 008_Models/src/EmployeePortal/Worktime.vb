' Holds one work-time record as plain data. It stores the day, optional planned and actual start
' and end times, a break value and a state. It also keeps the names and integer colors of the
' linked activity, business, department and workplace.
Namespace EmployeePortal
    Public Class Worktime
        Public Property WorktimeUID As Guid
        Public Property [Break] As Double
        Public Property Day As Date
        Public Property EmploymentUID As Guid
        Public Property IsDeleted As Boolean
        Public Property IsBreak As Boolean
        ''' <summary>
        ''' These are nullable, so an entry can lack planned times.
        ''' </summary>
        Public Property PlanStart As Date?
        Public Property PlanEnd As Date?
        Public Property State As HumanResourcesEnums.ZeitenStatusEinsatz
        Public Property WorkEnd As Date?
        Public Property WorkStart As Date?
        Public Property WorkedHoursNetto As Double
        Public Property ActivityColor As Integer
        Public Property ActivityName As String
        Public Property BusinessColor As Integer
        Public Property BusinessName As String
        Public Property DepartmentColor As Integer
        Public Property DepartmentName As String
        Public Property WorkplaceColor As Integer
        Public Property WorkplaceName As String
    End Class
End Namespace
