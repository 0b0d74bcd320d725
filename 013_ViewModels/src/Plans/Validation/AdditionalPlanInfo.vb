' Holds the extra context that plan validation uses alongside a plan: the neighbouring previous
' and next plans, and the hours worked per week and per month. All four are plain settable
' properties with no logic of their own.
Imports Models.Plans.Validation

Namespace Plans.Validation
Public Class AdditionalPlanInfo
    Implements IAdditionalPlanInformation

    ''' <summary>
    ''' Backing store for MonthlyWorkedHours, which reads and writes it directly; it stays 0 until a
    ''' value is set.
    ''' </summary>
    Private _MonthlyHours As Double

    ''' <inheritdoc />
    Public Property NextPlan As IPlanValidationSource Implements IAdditionalPlanInformation.NextPlan

    ''' <inheritdoc />
    Public Property PreviousPlan As IPlanValidationSource Implements IAdditionalPlanInformation.PreviousPlan

    ''' <inheritdoc />
    Public Property WeeklyWorkedHours As Double Implements IAdditionalPlanInformation.WeeklyWorkedHours

    ''' <inheritdoc />
    Public Property MonthlyWorkedHours As Double Implements IAdditionalPlanInformation.MonthlyWorkedHours
        Get
            Return _MonthlyHours
        End Get
        Set(value As Double)
            _MonthlyHours = value
        End Set
    End Property

End Class
End Namespace
