Namespace Employees
''' <summary>
''' Holds one employment's hour totals for one year, which the constructor sets and which can still
''' be changed afterward. DifferenceHours is recomputed on every read, so it follows later changes
''' to worked, absence or required hours. BalanceHours is not set by the constructor and stays 0
''' until assigned.
''' </summary>
Public Class YearTimesSummary
    Public Sub New(employmentId As Guid, year As Integer, workedHours As Double, planHours As Double, absenceHours As Double, requiredHours As Double, compensationHours As Double)
        Me.EmploymentId = employmentId
        Me.Year = year
        Me.WorkedHours = workedHours
        Me.PlanHours = planHours
        Me.AbsenceHours = absenceHours
        Me.RequiredHours = requiredHours
        Me.CompensationHours = compensationHours
    End Sub

    Public Property EmploymentId As Guid
    Public Property Year As Integer

    Public Property AbsenceHours As Double

    Public Property PlanHours As Double

    Public Property RequiredHours As Double

    Public Property WorkedHours As Double

    Public Property CompensationHours As Double

    Public ReadOnly Property DifferenceHours As Double
        Get
            ' Absence counts as credited time. Compensation and plan hours are left out: worked
            ' 1600 + absence 120 - required 1700 = 20.
            Return WorkedHours + AbsenceHours - RequiredHours
        End Get
    End Property

    Public Property BalanceHours As Double

    ''' <summary>
    ''' Returns just the year, so two employments' summaries for the same year print alike.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Year.ToString
    End Function
End Class
End Namespace
