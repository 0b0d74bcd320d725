Namespace Plans.Validation
    ''' <summary>
    ''' Specifies the type of overlaping
    ''' </summary>
    <Flags()>
    Public Enum OverlappingTypes
        ''' <summary>
        ''' No overlapping
        ''' </summary>
        None = 0

        ''' <summary>
        ''' Overlapping starttime
        ''' </summary>
        StartTime = 1

        ''' <summary>
        ''' Overlapping endtime
        ''' </summary>
        EndTime = 2

        ''' <summary>
        ''' The names the plan overlapping check uses for StartTime and EndTime
        ''' </summary>
        OverlappingAtStart = StartTime
        OverlappingAtEnd = EndTime
    End Enum
End Namespace
