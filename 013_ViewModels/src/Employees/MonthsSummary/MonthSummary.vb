' Hour totals for one month of an employee summary, with the month held as a plain integer.
Namespace Employees.MonthsSummary
    Public Class MonthSummary
        Public Property Month As Integer
        Public Property AbsenceHours As Double
        Public Property ContractHours As Double
        Public Property MaximumHours As Double
        Public Property RequiredHours As Double
        Public Property WorkedHours As Double
    End Class
End Namespace
