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
        OverdueTasks
        ''' <summary>
        ''' The names the view models use for the same selections.
        ''' </summary>
        Both = All
        CustomerProject = Projects
        Customers = Projects
        Sprint = Sprints
        Dealines = Sprints
        Employments = Employment
        People = Employment
        FutureTasks = MyDay
    End Enum

End Namespace
