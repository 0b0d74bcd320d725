Namespace Plans.Validation
    ''' <summary>
    ''' Represents additional informatoin which is needed while validating plans
    ''' </summary>
    Public Interface IAdditionalPlanInformation
        ''' <summary>
        ''' Gets or Sets the plan of the next day
        ''' </summary>
        Property NextPlan As IPlanValidationSource
        ''' <summary>
        ''' Gets or Sets the plan of the previous day
        ''' </summary>
        Property PreviousPlan As IPlanValidationSource
        ''' <summary>
        ''' Gets or Sets the work hours of the plan of the current week before and after the selected plan
        ''' </summary>
        Property WeeklyWorkedHours As Double
        ''' <summary>
        ''' Gets or Sets the work hours of the plan of the current month before and after the selected plan
        ''' </summary>
        Property MonthlyWorkedHours As Double
    End Interface
End Namespace
