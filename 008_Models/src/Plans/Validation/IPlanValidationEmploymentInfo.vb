Namespace Plans.Validation
    ''' <summary>
    ''' MonthlyHours and WeeklyHours are contract limits that can be compared with the worked hours
    ''' in IAdditionalPlanInformation.
    ''' </summary>
    Public Interface IPlanValidationEmploymentInfo
        Property EmploymentId As Guid
        ''' <summary>
        ''' Gets or Sets the age of the employment, if the participant of the employment is a person. NULL: if not exists
        ''' </summary>
        Property Age As Integer?
        ''' <summary>
        ''' Gets or Sets the monthly working hours based on the planned working hours in the contract
        ''' </summary>
        Property MonthlyHours As Double
        ''' <summary>
        ''' Gets or Sets the weekly working hours based on the planned working hours in the contract
        ''' </summary>
        Property WeeklyHours As Double
    End Interface
End Namespace
