Namespace Plans.Validation
    ''' <summary>
    ''' Specifies the operators which can be used in a comparison
    ''' </summary>
    Public Enum ComponentOperators
        ''' <summary>
        ''' Less then "Left is less than right"
        ''' </summary>
        LessThan

        ''' <summary>
        ''' Less then equals "Left is less than or equal to right"
        ''' </summary>
        LessThanOrEqual

        ''' <summary>
        ''' Equals "Left is equals right"
        ''' </summary>
        [Equals]

        ''' <summary>
        ''' Greater than equals "Left is greater than or equal to right"
        ''' </summary>
        GreaterThanOrEquals

        ''' <summary>
        ''' Greater than "Left is greater than right"
        ''' </summary>
        GreaterThan
    End Enum
End Namespace
