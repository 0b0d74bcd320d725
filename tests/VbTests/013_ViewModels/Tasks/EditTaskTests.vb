Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports ViewModels.TaskManagement
Imports Xunit

Public Class EditTaskTests

    <Fact>
    Public Sub EditingATask_MarksItUnsavedKeepsTheMarkOverListSwapsAndNumbersNewActions()
        Dim added As New List(Of TaskActionData)
        ' Records every action handed to the repository's Add.
        Dim actions = New InterfaceFake(Of ITaskActionsRepository)().Answer("Add",
            Function(args) As Object
                added.Add(DirectCast(args(0), TaskActionData))
                Return Nothing
            End Function).Instance
        Dim unitOfWork = New InterfaceFake(Of ITaskUnitOfWork)().Answer("get_Actions", Function(args) actions).Instance
        ' Creates the Entities context with the connection string from the data model tests.
        Dim contextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())
        Using viewModel As New EditTaskViewModel(contextFactory, unitOfWork, Nothing, Nothing, Guid.NewGuid(), 0, Nothing, Nothing, Nothing,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Creating an action is not possible before a task is set.
            Assert.False(viewModel.CreateActionCommand.CanExecute(Nothing))
            ' Setting the task itself does not count as an unsaved change.
            viewModel.Task = New TaskData() With {.TaskUID = Guid.NewGuid()}
            Assert.False(viewModel.HasUnsavedChanges)

            ' Replacing the Kinds list does not mark the task as unsaved.
            viewModel.Kinds = New List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.TaskArten))
            Assert.False(viewModel.TaskHasUnsavedChanges)
            viewModel.TaskName = "Angebot schreiben"
            Assert.True(viewModel.HasUnsavedChanges)
            ' Clears the mark, so the following assertion can only pass if creating actions sets
            ' it again.
            viewModel.TaskHasUnsavedChanges = False

            viewModel.CreateActionCommand.Execute(Nothing)
            viewModel.CreateActionCommand.Execute(Nothing)
            ' The two new actions are numbered 1 and 2 in creation order.
            Assert.Equal({1, 2}, viewModel.Actions.Select(Function(x) x.Step))
            ' Each created action is added to the repository, in the same order as in Actions.
            Assert.Equal(viewModel.Actions, added)
            ' The newest action becomes the selected one.
            Assert.Same(added(1), viewModel.SelectedAction)
            Assert.True(viewModel.TaskHasUnsavedChanges)
        End Using
    End Sub

    <Fact>
    Public Sub TurningRepeatsOn_AnnouncesTheNewRepeatsDates()
        Dim contextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())
        Using viewModel As New EditTaskViewModel(contextFactory, New InterfaceFake(Of ITaskUnitOfWork)().Instance, Nothing, Nothing, Guid.NewGuid(), 0, Nothing, Nothing, Nothing,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            viewModel.Task = New TaskData() With {.TaskUID = Guid.NewGuid()}
            Dim announced As New List(Of String)
            AddHandler viewModel.PropertyChanged, Sub(sender, e) announced.Add(e.PropertyName)
            ' Switching repeats on has to announce the repeat dates so bound views refresh them.
            viewModel.HasRepeat = True
            Assert.Contains(NameOf(viewModel.RepeatStart), announced)
            Assert.Contains(NameOf(viewModel.RepeatEnd), announced)
            ' RepeatEnd is set to the day after today.
            Assert.Equal(Date.Today.AddDays(1), viewModel.RepeatEnd)
        End Using
    End Sub

    <Fact>
    Public Async Function EditingAStoredContext_MarksItChangedForTheSave() As Threading.Tasks.Task
        Dim stored As New TaskContext With {.ContextUID = Guid.NewGuid(), .Name = "Lager", .Color = 3}
        Dim changed As New List(Of TaskContext)
        ' Records each context passed to MarkAsChanged.
        Dim contexts = New InterfaceFake(Of ITaskContextsRepository)().
            Answer("GetCurrentContexts", Function(args) New List(Of TaskContext) From {stored}).
            Answer("MarkAsChanged", Function(args) As Object
                                        changed.Add(DirectCast(args(0), TaskContext))
                                        Return Nothing
                                    End Function).Instance
        ' get_TaskContext is the getter of the TaskContext property on the unit of work.
        Dim viewModel As New EditTaskContextsViewModel(New InterfaceFake(Of ITaskUnitOfWork)().Answer("get_TaskContext", Function(args) contexts).Instance, Nothing, Nothing, Nothing)
        Await viewModel.LoadDataAsync()
        viewModel.SelectedContext = viewModel.Contexts.Single()
        viewModel.ContextName = "Werkstatt"
        Assert.True(viewModel.HasChanges)
        ' Exactly one MarkAsChanged call, for the loaded context object itself.
        Assert.Equal({stored}, changed)
    End Function

    <Fact>
    Public Async Function DeletingAContext_DropsItsParentChoiceAndAnnouncesTheNextContext() As Threading.Tasks.Task
        Dim first As New TaskContext With {.ContextUID = Guid.NewGuid(), .Name = "Lager", .SortId = 1}
        Dim second As New TaskContext With {.ContextUID = Guid.NewGuid(), .Name = "Werkstatt", .SortId = 2}
        Dim contexts = New InterfaceFake(Of ITaskContextsRepository)().Answer("GetCurrentContexts", Function(args) New List(Of TaskContext) From {first, second}).Instance
        Dim viewModel As New EditTaskContextsViewModel(New InterfaceFake(Of ITaskUnitOfWork)().Answer("get_TaskContext", Function(args) contexts).Instance, Nothing, Nothing, Nothing)
        Await viewModel.LoadDataAsync()
        viewModel.SelectedContext = first
        Dim announced As New List(Of String)
        AddHandler viewModel.PropertyChanged, Sub(sender, e) announced.Add(e.PropertyName)
        ' Deletes the selected context, Lager.
        viewModel.DeleteContext()
        ' The parent choices are the Keiner entry followed by the remaining contexts; the deleted
        ' Lager is gone.
        Assert.Equal({"Keiner", "Werkstatt"}, viewModel.ParentContexts.Select(Function(x) x.Name))
        ' The remaining context, Werkstatt, takes over, so ContextName shows its name.
        Assert.Equal("Werkstatt", viewModel.ContextName)
        ' The name change is announced, so bound views show the new context.
        Assert.Contains(NameOf(viewModel.ContextName), announced)
    End Function

End Class
