Namespace Plans.Validation
    ''' <summary>
    ''' Specifies the types of a violation
    ''' </summary>
    <Flags()>
    Public Enum ContractViolationTypes
        ''' <summary>
        ''' No violation
        ''' </summary>
        None = 0

        ''' <summary>
        ''' The weekly hours exceeded
        ''' </summary>
        WeeklyHoursExceeded = 1

        ''' <summary>
        ''' The monthly hours where exceeded
        ''' </summary>
        MonthlyHoursExceeded = 2
    End Enum
End Namespace
