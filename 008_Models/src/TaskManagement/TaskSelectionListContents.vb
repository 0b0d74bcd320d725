Namespace TaskManagement

    Public Enum TaskSelectionListContents
        ''' <summary>
        ''' All is 99; Projects restarts at 0, so MyDay is 4.
        ''' </summary>
        All = 99
        Projects = 0
        Sprints
        Teams
        Employment
        MyDay
    End Enum

End Namespace
