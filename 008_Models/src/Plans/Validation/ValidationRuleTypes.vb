Namespace Plans.Validation
    ''' <summary>
    ''' Specifies the types of a validationrule
    ''' </summary>
    Public Enum ValidationRuleTypes
        ''' <summary>
        ''' The rule specifies a warning (Plan entry is displayed with an warning)
        ''' </summary>
        Warning = 0

        ''' <summary>
        ''' The rule specifies a violation (Plan entry is displayed with an violation, overlapping plan can be created only)
        ''' </summary>
        Violation
    End Enum
End Namespace
