' Vacation balances are computed from the stored day counts.
Namespace Employees
Public Class VacationSummary

    Public Property RestPreviousYear As Double

    Public Property Expired As Double

    Public Property Days As Double

    Public Property TakenDays As Double

    Public Property DiseaseDays As Double

    ''' <summary>
    ''' For example, 25 Days plus 3 RestPreviousYear minus 1 Expired gives 27.
    ''' </summary>
    Public ReadOnly Property EntitledDays As Double
        Get
            Return Days + RestPreviousYear - Expired
        End Get
    End Property

    ''' <summary>
    ''' Nothing clamps this, so taking more days than entitled makes Rest negative.
    ''' </summary>
    Public ReadOnly Property Rest As Double
        Get
            Return EntitledDays - TakenDays
        End Get
    End Property
End Class
End Namespace
