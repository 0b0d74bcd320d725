Namespace Plans.Validation
    ''' <summary>
    ''' Represents data which is needed, to validate plans
    ''' </summary>
    Public Interface IPlanValidationSource
        ''' <summary>
        ''' Gets or Sets the unique identifier of the plan
        ''' </summary>
        Property PlanId As Guid

        ''' <summary>
        ''' Gets or Sets the employment unique identifier of the plan
        ''' </summary>
        Property EmploymentId As Guid

        ''' <summary>
        ''' Gets or Sets the activity unique identifier of the plan
        ''' </summary>
        Property ActivityId As Guid

        ''' <summary>
        ''' Gets or Sets the business unique identifier of the plan
        ''' </summary>
        Property BusinessId As Guid

        ''' <summary>
        ''' Gets or Sets the department unique identifier of the plan
        ''' </summary>
        Property DepartmentId As Guid

        ''' <summary>
        ''' Gets or Sets the workplace unique identifier of the plan
        ''' </summary>
        Property WorkplaceId As Guid

        ''' <summary>
        ''' Gets or Sets the day of the plan
        ''' </summary>
        Property Day As Date


        ''' <summary>
        ''' Gets or Sets the starttime of the plan
        ''' </summary>
        Property From As Date?

        ''' <summary>
        ''' Gets or Sets the endtime of the plan
        ''' </summary>
        Property Until As Date?

        ''' <summary>
        ''' Gets or Sets the break of the plan
        ''' </summary>
        Property Break As Double
        ''' <summary>
        ''' Gets or Sets the hours of the plan
        ''' </summary>
        Property Hours As Double
    End Interface


End Namespace
