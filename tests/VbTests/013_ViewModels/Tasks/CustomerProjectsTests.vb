Imports HumanResourcesEnums
Imports Models.CustomerManagement
Imports Models.Solrotro
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports Xunit

Public Class CustomerProjectsTests

    <Fact>
    Public Async Function CustomerProjects_SelectTheFirstProjectAndListItsTasksByPriorityWithSubTasksUnderTheirParent() As Task
        Dim user = Guid.NewGuid()
        ' Project B is returned before project A, so the selection cannot simply take the first
        ' returned project.
        Dim later As New CustomerProject With {.ProjectUID = Guid.NewGuid(), .Name = "B", .SortId = 2}
        Dim first As New CustomerProject With {.ProjectUID = Guid.NewGuid(), .Name = "A", .SortId = 1}
        ' The priorities 1, 3 and 2 are set by casting plain numbers; child hangs under parent.
        Dim parent As New ProjectTaskData With {.TaskUID = Guid.NewGuid(), .Priority = CType(1, TaskPrioritäten)}
        Dim child As New ProjectTaskData With {.TaskUID = Guid.NewGuid(), .Priority = CType(3, TaskPrioritäten), .ParentTaskUID = parent.TaskUID}
        Dim other As New ProjectTaskData With {.TaskUID = Guid.NewGuid(), .Priority = CType(2, TaskPrioritäten)}
        Dim askedProjects As IEnumerable(Of Guid) = Nothing
        Dim projects = New InterfaceFake(Of ICustomerProjectRepository)().Answer("GetProjectsForEmployment", Function(args) {later, first}).Instance
        Dim tasks = New InterfaceFake(Of ICustomerProjectTasksRepository)().Answer("GetTasks",
            Function(args)
                ' Copies the asked project ids into a list so they can be compared after loading.
                askedProjects = DirectCast(args(0), IEnumerable(Of Guid)).ToList()
                Return {parent, child, other}
            End Function).Instance
        Dim employments = New InterfaceFake(Of Models.Feeds.IEmploymentsRepository)().Answer("GetItem", Function(args) New Models.Feeds.Employment With {.EmploymentUID = user}).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().
            Answer("get_CustomerProjects", Function(args) projects).Answer("get_CustomerProjectTasks", Function(args) tasks).
            Answer("get_Employments", Function(args) employments).Instance
        Dim errors As New List(Of Exception)
        ' Records each exception handed to the handler, so a swallowed error still fails the test.
        Dim handler = New InterfaceFake(Of IExceptionHandler)().Answer("HandleException", Function(args) As Object
                                                                                   errors.Add(args.OfType(Of Exception).FirstOrDefault)
                                                                                   Return Nothing
                                                                               End Function).Instance
        Dim viewModel As New CustomerProjectsViewModel(unitOfWork, user, handler, New InterfaceFake(Of IViewModelStringsService)().Instance)

        Await viewModel.LoadProjectsAsync()

        Assert.Empty(errors)
        ' The project with the lowest SortId is selected, even though it was returned second.
        Assert.Same(first, viewModel.SelectedProject)
        ' Tasks are asked for the selected project only.
        Assert.Equal({first.ProjectUID}, askedProjects)
        ' Top-level tasks come by falling Priority value: other (2) before parent (1). Child (3)
        ' follows its parent directly instead of leading the list.
        Assert.Equal({other, parent, child}, viewModel.Tasks)
    End Function

    <Fact>
    Public Async Function CustomerProjects_ListAnEntryWithoutIdOnceAndASubTaskWhoseParentIsNotLoaded() As Task
        Dim user = Guid.NewGuid()
        Dim project As New CustomerProject With {.ProjectUID = Guid.NewGuid(), .Name = "A", .SortId = 1}
        ' No TaskUID is set, so this task has no id of its own.
        Dim withoutId As New ProjectTaskData With {.Priority = CType(2, TaskPrioritäten)}
        ' The parent id is new and matches no loaded task.
        Dim orphan As New ProjectTaskData With {.TaskUID = Guid.NewGuid(), .Priority = CType(1, TaskPrioritäten), .ParentTaskUID = Guid.NewGuid()}
        Dim projects = New InterfaceFake(Of ICustomerProjectRepository)().Answer("GetProjectsForEmployment", Function(args) {project}).Instance
        Dim tasks = New InterfaceFake(Of ICustomerProjectTasksRepository)().Answer("GetTasks", Function(args) {withoutId, orphan}).Instance
        Dim employments = New InterfaceFake(Of Models.Feeds.IEmploymentsRepository)().Answer("GetItem", Function(args) New Models.Feeds.Employment With {.EmploymentUID = user}).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().
            Answer("get_CustomerProjects", Function(args) projects).Answer("get_CustomerProjectTasks", Function(args) tasks).
            Answer("get_Employments", Function(args) employments).Instance
        ' The exception handler fake has no answers.
        Dim viewModel As New CustomerProjectsViewModel(unitOfWork, user, New InterfaceFake(Of IExceptionHandler)().Instance, New InterfaceFake(Of IViewModelStringsService)().Instance)

        Await viewModel.LoadProjectsAsync()

        ' Exactly two entries, each once. The orphan appears at top level, after withoutId because
        ' its priority value 1 is lower than 2.
        Assert.Equal({withoutId, orphan}, viewModel.Tasks)
    End Function

End Class
