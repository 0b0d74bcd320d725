' Pairs a named time range with an employee count and its percentage.
Namespace Analysis.EmploymentTime
Public Class TimeRangeAmount
    Public Property Employees As Integer
    Public Property Percentage As Double
    Public Property TimeRangeName As String
End Class
End Namespace
