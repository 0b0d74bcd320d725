Namespace Plans.Validation
    ''' <summary>
    ''' Represents a component of a rule which can be used to specify a rule
    ''' </summary>
    Public Interface IPlanRuleComponent
        ''' <summary>
        ''' Checks wheter the component applies to the given plan
        ''' </summary>
        ''' <param name="planInfo">the adjacent plan of the plan</param>
        ''' <param name="employment">the employment info which contains information about the age and contract limits</param>
        Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean
    End Interface
End Namespace
