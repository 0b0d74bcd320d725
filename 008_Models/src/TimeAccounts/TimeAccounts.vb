' Plain data holders for time-account figures. MonthSummary carries one employment's required,
' worked, absence, difference, equalization and saldo values for a month, in both days and hours.
' Saldo carries a starting balance and a delta for a date range. Neither class computes anything;
' all values come from callers.
Namespace TimeAccounts

    Public Class MonthSummary
        Public Property EmploymentUID As Guid
        ''' <summary>
        ''' Month is a plain Integer, and nothing here limits its range.
        ''' </summary>
        Public Property Month As Integer
        Public Property AbsenceDays As Double
        Public Property AbsenceHours As Double
        Public Property DifferenceDays As Double
        Public Property DifferenceHours As Double
        Public Property EqualizationDays As Double
        Public Property EqualizationHours As Double
        Public Property RequiredDays As Double
        Public Property RequiredHours As Double
        Public Property SaldoHours As Double
        Public Property WorkedDays As Double
        Public Property WorkedHours As Double
    End Class

    Public Class Saldo
        Public Property BeschäftigungUID As Guid
        Public Property ZeitraumVon As Date
        Public Property ZeitraumBis As Date
        Public Property StundenDelta As Double
        Public Property TageDelta As Double
        Public Property StundenStart As Double
        Public Property TageStart As Double
    End Class

End Namespace
