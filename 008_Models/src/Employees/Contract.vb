' Holds one employment's pay and hour figures, linked by EmploymentUID; the values are only stored
' here, so nothing keeps them consistent with each other.
Namespace Employees
Public Class Contract
    Public Property EmploymentUID As Guid
    Public Property HourlyCosts As Double
    Public Property HourlyWage As Double
    Public Property MonthHours As Double
    Public Property MonthlySalary As Double
    Public Property Salary As Double
    Public Property WeekHours As Double
    Public Property WeekDays As Double
End Class
End Namespace
