Imports Models.Plans.Validation

Namespace Plans.Validation
''' <summary>
''' Holds values set by the caller. Nothing is checked, and unset plans stay Nothing.
''' </summary>
Public Class AdditionalPlanInfo
    Implements IAdditionalPlanInformation

    Private _MonthlyHours As Double

    ''' <inheritdoc />
    Public Property NextPlan As IPlanValidationSource Implements IAdditionalPlanInformation.NextPlan

    ''' <inheritdoc />
    Public Property PreviousPlan As IPlanValidationSource Implements IAdditionalPlanInformation.PreviousPlan

    ''' <inheritdoc />
    Public Property WeeklyWorkedHours As Double Implements IAdditionalPlanInformation.WeeklyWorkedHours

    ''' <summary>
    ''' Interface callers read this value as MonthlyHours. Class callers read it as
    ''' MonthlyWorkedHours. Both names use one field.
    ''' </summary>
    Public Property MonthlyWorkedHours As Double Implements IAdditionalPlanInformation.MonthlyHours
        Get
            Return _MonthlyHours
        End Get
        Set(value As Double)
            _MonthlyHours = value
        End Set
    End Property

End Class
End Namespace
