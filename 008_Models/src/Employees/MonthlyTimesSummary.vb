Option Strict On
Option Explicit On

Namespace Employees

    ''' <summary>
    ''' Monthly totals of one employee. Only DifferenceHours is calculated here, and every other
    ''' figure is set from outside.
    ''' </summary>
    Public Class MonthlyTimesSummary

        ''' <summary>
        ''' Eindeutiger Identifikator des Mitarbeiters
        ''' </summary>
        Public Property EmploymentUID As Guid

        ''' <summary>
        ''' Jahr als 4-Stellige Zahl
        ''' </summary>
        Public Property Year As Integer

        ''' <summary>
        ''' Monatsnummer
        ''' </summary>
        Public Property Month As Integer

        ''' <summary>
        ''' Erster Tag des Monats im Jahr Year
        ''' </summary>
        Public ReadOnly Property DayOfMonth() As Date
            Get
                ' Takes the year from Year. Month must be 1 to 12, otherwise
                ' the Date constructor throws ArgumentOutOfRangeException.
                Return New Date(Me.Year, Me.Month, 1)
            End Get
        End Property

        ''' <summary>
        ''' gebuchte Abwesenheit in Stunden
        ''' </summary>
        Public Property AbsenceHours As Double

        ''' <summary>
        ''' Summe geplante Stunden. Dies ist der Plan des Monats.
        ''' </summary>
        Public Property PlanHours As Double

        ''' <summary>
        ''' Solleerfüllung noch nicht geleistet Stunden des Modnats
        ''' </summary>
        Public Property RequiredHours As Double

        ''' <summary>
        ''' gebuchte geleistete Stunden. Gearbeitet, Pause, (Dienstreise, Fortbildung, Schule etc.pp.)
        ''' </summary>
        Public Property WorkedHours As Double

        ''' <summary>
        ''' Ausgleich von Mehr- und Minderstunden
        ''' </summary>
        Public Property CompensationHours As Double

        ''' <summary>
        ''' Monatsdifferenz von Soll und Ist. Positiv und Negativ
        ''' </summary>
        Public ReadOnly Property DifferenceHours() As Double
            Get
                ' Example: 150 worked plus 16 absence minus 160 required gives 6. PlanHours,
                ' CompensationHours and BalanceHours do not enter the difference.
                Return Me.WorkedHours + Me.AbsenceHours - Me.RequiredHours
            End Get
        End Property

        ''' <summary>
        ''' Saldo des Monats
        ''' </summary>
        Public Property BalanceHours As Double

        ''' <summary>
        ''' Anzeigetext des Monatsabschnitts
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Numbers are not padded, so month 3 prints as "M:3".
            Return String.Format("Y:{0} M:{1}", Me.Year, Me.Month)
        End Function
    End Class

End Namespace
