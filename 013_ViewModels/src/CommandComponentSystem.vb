Imports Models.TaskManagement

''' <summary>
''' The command components that the program hands to the view models of roadmaps, user stories,
''' tasks, rooms and events. Each component is answered by the object the program gives at
''' creation; created without one, it offers no command and the view models leave those actions off.
''' </summary>
Public Class CommandComponentSystem
    Implements Roadmaps.Commands.ICreateGoalCommandComponent, Roadmaps.Commands.ICreateChapterCommandComponent, Roadmaps.Commands.ICreateRoadmapCommandComponent, Roadmaps.Commands.IOpenGoalCommandComponent, Roadmaps.Commands.IOpenRoadmapCommandComponent, Roadmaps.Commands.ISelectGoalCommandComponent, Roadmaps.Commands.ISelectChapterCommandComponent, Roadmaps.Commands.ISelectRoadmapCommandComponent, Roadmaps.Commands.IOpenChapterCommandComponent, TaskManagement.ISelectProjectCommandComponent, CustomerManagement.ISelectCustomerProjectCommandComponent, Common.Commands.ISelectCategoryGroupCommandCommandComponent, CustomerManagement.ISelectCustomerCommandComponent, Organization.Commands.ISelectTeamCommandComponent, Employees.Command.ISelectEmploymentCommandComponent, TaskManagement.UserStories.IEditUserStoryCommandComponent, Tasks.ICreateTaskCommandComponent, Tasks.IEditTaskCommandComponent

    ''' <summary>
    ''' One object that may implement any number of the component interfaces listed above, or none;
    ''' every getter tests it on its own, so for example an object implementing only
    ''' ISelectTeamCommandComponent makes GetSelectTeamCommand forward while every other getter
    ''' returns Nothing.
    ''' </summary>
    Private ReadOnly _components As Object

    ''' <summary>
    ''' The argument is stored without a type check; an object that implements none of the
    ''' interfaces is accepted here and only shows up as Nothing from each getter. Passing another
    ''' CommandComponentSystem works as a chain, since it implements all of them and forwards in
    ''' turn.
    ''' </summary>
    Public Sub New(Optional components As Object = Nothing)
        _components = components
    End Sub

    ''' <summary>
    ''' TryCast gives Nothing when the object is missing or lacks the interface, and the ?. call
    ''' then yields Nothing instead of throwing; a Nothing returned by the object itself passes
    ''' through unchanged.
    ''' </summary>
    Public Function GetCreateGoalCommand() As Roadmaps.Commands.ICreateGoalCommand Implements Roadmaps.Commands.ICreateGoalCommandComponent.GetCreateGoalCommand
        Return TryCast(_components, Roadmaps.Commands.ICreateGoalCommandComponent)?.GetCreateGoalCommand()
    End Function

    Public Function GetCreateChapterCommand() As Roadmaps.Commands.ICreateChapterCommand Implements Roadmaps.Commands.ICreateChapterCommandComponent.GetCreateChapterCommand
        Return TryCast(_components, Roadmaps.Commands.ICreateChapterCommandComponent)?.GetCreateChapterCommand()
    End Function

    ''' <summary>
    ''' Same pattern as the goal command: the result comes straight from the object, so each call
    ''' asks it again and nothing is cached here.
    ''' </summary>
    Public Function GetCreateRoadmapCommand() As Roadmaps.Commands.ICreateRoadmapCommand Implements Roadmaps.Commands.ICreateRoadmapCommandComponent.GetCreateRoadmapCommand
        Return TryCast(_components, Roadmaps.Commands.ICreateRoadmapCommandComponent)?.GetCreateRoadmapCommand()
    End Function

    Public Function GetOpenGoalCommand() As Roadmaps.Commands.IOpenGoalCommand Implements Roadmaps.Commands.IOpenGoalCommandComponent.GetOpenGoalCommand
        Return TryCast(_components, Roadmaps.Commands.IOpenGoalCommandComponent)?.GetOpenGoalCommand()
    End Function

    Public Function GetOpenRoadmapCommand() As Roadmaps.Commands.IOpenRoadmapCommand Implements Roadmaps.Commands.IOpenRoadmapCommandComponent.GetOpenRoadmapCommand
        Return TryCast(_components, Roadmaps.Commands.IOpenRoadmapCommandComponent)?.GetOpenRoadmapCommand()
    End Function

    ''' <summary>
    ''' The select getters for goal, chapter and roadmap forward the same way; none of them depends
    ''' on the others, so an object may offer selecting a goal without offering to open or create
    ''' one.
    ''' </summary>
    Public Function GetSelectGoalCommand() As Roadmaps.Commands.ISelectGoalCommand Implements Roadmaps.Commands.ISelectGoalCommandComponent.GetSelectGoalCommand
        Return TryCast(_components, Roadmaps.Commands.ISelectGoalCommandComponent)?.GetSelectGoalCommand()
    End Function

    Public Function GetSelectChapterCommand() As Roadmaps.Commands.ISelectChapterCommand Implements Roadmaps.Commands.ISelectChapterCommandComponent.GetSelectChapterCommand
        Return TryCast(_components, Roadmaps.Commands.ISelectChapterCommandComponent)?.GetSelectChapterCommand()
    End Function

    Public Function GetSelectRoadmapCommand() As Roadmaps.Commands.ISelectRoadmapCommand Implements Roadmaps.Commands.ISelectRoadmapCommandComponent.GetSelectRoadmapCommand
        Return TryCast(_components, Roadmaps.Commands.ISelectRoadmapCommandComponent)?.GetSelectRoadmapCommand()
    End Function

    Public Function GetOpenChapterCommand() As Roadmaps.Commands.IOpenChapterCommand Implements Roadmaps.Commands.IOpenChapterCommandComponent.GetOpenChapterCommand
        Return TryCast(_components, Roadmaps.Commands.IOpenChapterCommandComponent)?.GetOpenChapterCommand()
    End Function

    ''' <summary>
    ''' Project selection from task management is separate from the customer project selection
    ''' below; each is looked up under its own interface, so an object can offer either one alone.
    ''' </summary>
    Public Function GetSelectProjectCommand() As TaskManagement.ISelectProjectCommand Implements TaskManagement.ISelectProjectCommandComponent.GetSelectProjectCommand
        Return TryCast(_components, TaskManagement.ISelectProjectCommandComponent)?.GetSelectProjectCommand()
    End Function

    Public Function GetSelectCustomerProjectCommand() As CustomerManagement.ISelectCustomerProjectCommand Implements CustomerManagement.ISelectCustomerProjectCommandComponent.GetSelectCustomerProjectCommand
        Return TryCast(_components, CustomerManagement.ISelectCustomerProjectCommandComponent)?.GetSelectCustomerProjectCommand()
    End Function

    Public Function GetSelectCategoryAndGroupCommand() As Common.Commands.ISelectCategoryGroupCommand Implements Common.Commands.ISelectCategoryGroupCommandCommandComponent.GetSelectCategoryAndGroupCommand
        Return TryCast(_components, Common.Commands.ISelectCategoryGroupCommandCommandComponent)?.GetSelectCategoryAndGroupCommand()
    End Function

    Public Function GetSelectCustomerCommand() As CustomerManagement.ISelectCustomerCommand Implements CustomerManagement.ISelectCustomerCommandComponent.GetSelectCustomerCommand
        Return TryCast(_components, CustomerManagement.ISelectCustomerCommandComponent)?.GetSelectCustomerCommand()
    End Function

    Public Function GetSelectTeamCommand() As Organization.Commands.ISelectTeamCommand Implements Organization.Commands.ISelectTeamCommandComponent.GetSelectTeamCommand
        Return TryCast(_components, Organization.Commands.ISelectTeamCommandComponent)?.GetSelectTeamCommand()
    End Function

    ''' <summary>
    ''' Employment selection follows the same rule: the command is whatever the object returns, or
    ''' Nothing.
    ''' </summary>
    Public Function GetSelectEmploymentCommand() As Employees.Command.ISelectEmploymentCommand Implements Employees.Command.ISelectEmploymentCommandComponent.GetSelectEmploymentCommand
        Return TryCast(_components, Employees.Command.ISelectEmploymentCommandComponent)?.GetSelectEmploymentCommand()
    End Function

    ''' <summary>
    ''' The optional data components are handed on as received, including Nothing; when the object
    ''' lacks the interface they are not used at all and the result is Nothing.
    ''' </summary>
    Public Function GetEditUserStoryCommand(Optional dataComponents As IUserStoryDataComponentSystem = Nothing) As TaskManagement.UserStories.IEditUserStoryCommand Implements TaskManagement.UserStories.IEditUserStoryCommandComponent.GetEditUserStoryCommand
        Return TryCast(_components, TaskManagement.UserStories.IEditUserStoryCommandComponent)?.GetEditUserStoryCommand(dataComponents)
    End Function

    ''' <summary>
    ''' Task creation passes the flat task data components through just as editing does below, so
    ''' one IFlatTaskDataComponentSystem can serve both calls.
    ''' </summary>
    Public Function GetCreateTaskCommand(Optional dataComponents As IFlatTaskDataComponentSystem = Nothing) As Tasks.ICreateTaskCommand Implements Tasks.ICreateTaskCommandComponent.GetCreateTaskCommand
        Return TryCast(_components, Tasks.ICreateTaskCommandComponent)?.GetCreateTaskCommand(dataComponents)
    End Function

    ''' <summary>
    ''' Returns Nothing, not a default command, when the object cannot edit tasks, so a caller that
    ''' uses the result has to allow for Nothing.
    ''' </summary>
    Public Function GetEditTaskCommand(Optional dataComponents As IFlatTaskDataComponentSystem = Nothing) As Tasks.IEditTaskCommand Implements Tasks.IEditTaskCommandComponent.GetEditTaskCommand
        Return TryCast(_components, Tasks.IEditTaskCommandComponent)?.GetEditTaskCommand(dataComponents)
    End Function

End Class
