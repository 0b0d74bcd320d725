' Backs an editor for one user story: it creates a new story or opens an existing one, exposes the
' story's fields as bindable properties, and keeps the story's task list and participants in step
' with it. Loading and creating run the data queries on a background task, then assign Story, the
' type/state metadata and Tasks, then load participants, with BusyOperations raised for the whole
' span. Every field edit goes through OnStoryChanged, which marks the story changed in the data
' component system, flags HasChanges and triggers the auto-save hook from the base class.
' Picker-style fields (roadmap, goal, chapter, customer, project, responsible) are filled through
' optional commands in the CommandComponentSystem, and the Can* properties report whether a story
' is loaded and the needed command exists.
Imports Models

Imports Models.Common
Imports Models.Common.Collections
Imports Models.Employees
Imports Models.TaskManagement
Imports ViewModels.Participants
Imports ViewModels.Services
Imports ViewModels.Tasks

Imports HumanResourcesEnums

Namespace TaskManagement.UserStories

Partial Public Class EditUserStoryViewModel : Inherits AutoSaveViewModelBase : Implements ITaskPresetOverwritable, ViewModels.Services.INotifyContentChanged

    Public ReadOnly Property Participants As EditParticipantsViewModel

    ''' <summary>
    ''' Public entry point; it first runs the private constructor so the enum collections exist,
    ''' then stores the data components, services and commands, which every later method reads.
    ''' </summary>
    Public Sub New(dataComponentSystem As IUserStoryDataComponentSystem, Optional services As IServicesFactory = Nothing, Optional commands As CommandComponentSystem = Nothing)
        ' When services is Nothing the enum name service is Nothing too, so the name lambdas built
        ' there return Nothing for every value.
        Me.New(services?.GetEnumNamesService)
        _dataComponents = Me.ArgumentNull(dataComponentSystem, Nothing)
        SetServices(services)
        _commands = commands

        ' The participants editor shares the same data components, services and commands, so both
        ' view models work against the same data.
        _Participants = New EditParticipantsViewModel(dataComponentSystem, services, commands)

        ' The initial empty task collection is hooked here so that the Tasks setter and Dispose
        ' can later unhook it the same way as any collection assigned afterwards.
        AddHandler _tasks.CollectionChanged, AddressOf OnTasksChanged
    End Sub

    ''' <summary>
    ''' Builds the five enum lists used by selection controls; each item's display text comes from
    ''' the enum name service through the lambda, evaluated by EnumCollection.
    ''' </summary>
    Private Sub New(enumNameService As IEnumNamesService)
        _Markers = New EnumCollection(Of UserStoryMarker)(Function(s As UserStoryMarker) enumNameService?.GetName(s))
        _Priorities = New EnumCollection(Of UserStoryPriority)(Function(s As UserStoryPriority) enumNameService?.GetName(s))
        _StoryTypes = New EnumCollection(Of UserStoryTyp)(Function(s As UserStoryTyp) enumNameService?.GetName(s))
        _TemplateModes = New EnumCollection(Of UserStoryTemplate)(Function(s As UserStoryTemplate) enumNameService?.GetName(s))
        _ExpenditureIntervallModes = New EnumCollection(Of UserStoryExpenditureIntervall)(Function(s As UserStoryExpenditureIntervall) enumNameService?.GetName(s))
    End Sub

    Private _dataComponents As IUserStoryDataComponentSystem
    Private _commands As CommandComponentSystem
    Private _types As New List(Of Models.Common.Type)
    Private _states As New List(Of Models.Common.State)
    ''' <summary>
    ''' Read by CreateTask and CreateSubTask to decide whether the new task copies the selected task
    ''' or is built from the story's fields.
    ''' </summary>
    Private _duplicateTask As Boolean = False
    ''' <summary>
    ''' Holds the tasks of the current story; its CollectionChanged event is forwarded as
    ''' TasksChanged while it is the assigned collection.
    ''' </summary>
    Private _tasks As New ObservableCollection(Of TaskData)

    Public ReadOnly Property Markers As EnumCollection(Of UserStoryMarker)
    Public ReadOnly Property Priorities As EnumCollection(Of UserStoryPriority)
    Public ReadOnly Property StoryTypes As EnumCollection(Of UserStoryTyp)
    Public ReadOnly Property TemplateModes As EnumCollection(Of UserStoryTemplate)
    Public ReadOnly Property ExpenditureIntervallModes As EnumCollection(Of UserStoryExpenditureIntervall)

    ''' <summary>
    ''' Types and States are replaced only as whole lists through SetMetaData; Object.Equals on List
    ''' compares references, so each freshly queried list raises PropertyChanged even with the same
    ''' contents.
    ''' </summary>
    Public Property Types As List(Of Models.Common.Type)
        Get
            Return _types
        End Get
        Private Set(value As List(Of Models.Common.Type))
            If Object.Equals(_types, value) Then Exit Property
            _types = value
            OnPropertyChanged(NameOf(Types))
        End Set
    End Property

    Public Property States As List(Of Models.Common.State)
        Get
            Return _states
        End Get
        Private Set(value As List(Of Models.Common.State))
            If Object.Equals(_states, value) Then Exit Property
            _states = value
            OnPropertyChanged(NameOf(States))
        End Set
    End Property

    ''' <summary>
    ''' Lets the background load return both metadata lists as one value, which SetMetaData then
    ''' applies on the calling context.
    ''' </summary>
    Private Class MetaData
        Public Property Types As List(Of Models.Common.Type)
        Public Property States As List(Of Models.Common.State)
    End Class

    ''' <summary>
    ''' Builds an unsaved story with a new Id; it runs inside Task.Factory.StartNew from
    ''' CreateUserStory, so it only reads services and data components and touches no bound
    ''' property.
    ''' </summary>
    Private Function GetNewUserStory(Optional preset As CreateUserStoryPreset = Nothing) As UserStory
        Dim defaultMetaData = GetDefaultUserStoryMetaData()
        ' Localized placeholder used for every name that has no linked entity; when the services
        ' or the localization service are missing it is Nothing.
        Dim notAssigned As String = ServicesFactory?.GetLocalizationService?.NotAssigned
        Dim employmentData As Models.Employees.Employment = GetUserEmploymentData()

        ' Preset values win for goal, roadmap and chapter; for example a preset with RoadmapId set
        ' and RoadmapName Nothing yields that RoadmapId but the placeholder name. Without the
        ' user's employment, CreatorId becomes Guid.Empty and EmploymentId stays Nothing. Color -1
        ' matches the fallback the Color getter returns when no story is loaded.
        Return New UserStory With {
            .Color = -1,
            .CreatedAt = DateTime.Now,
            .CreatorId = If(employmentData?.EmploymentUID, Guid.Empty),
            .CustomerName = notAssigned,
            .EmploymentId = employmentData?.EmploymentUID,
            .EmploymentName = If(employmentData?.EmployeeName, notAssigned),
            .GoalId = preset?.GoalId,
            .GoalName = If(preset?.GoalName, notAssigned),
            .Id = Guid.NewGuid(),
            .Name = ServicesFactory?.GetLocalizationService?.NewUserStory,
            .ProjectName = notAssigned,
            .RoadmapId = preset?.RoadmapId,
            .RoadmapName = If(preset?.RoadmapName, notAssigned),
            .StateId = defaultMetaData.Item1?.StateUID,
            .TypeId = defaultMetaData.Item2?.TypeUID,
            .ChapterId = preset?.ChapterId,
            .ChapterName = If(preset?.ChapterName, notAssigned)
            }
    End Function

    ''' <summary>
    ''' Returns the default state and type for user stories as a tuple; Item1 and Item2 may be
    ''' Nothing, which leaves StateId and TypeId of the new story empty.
    ''' </summary>
    Private Function GetDefaultUserStoryMetaData() As (Models.Common.State, Models.Common.Type)
        Return (
            _dataComponents.States.GetDefaultState(StatuswerteTypen.UserStory),
            _dataComponents.Types.GetDefaultType(TypTypen.UserStory))
    End Function

    ''' <summary>
    ''' A Nothing argument leaves the current lists in place.
    ''' </summary>
    Private Sub SetMetaData(metaData As MetaData)
        If metaData Is Nothing Then Exit Sub
        Types = metaData.Types
        States = metaData.States
    End Sub

    ''' <summary>
    ''' Queries both lists synchronously; callers run it on a background task together with the
    ''' story query.
    ''' </summary>
    Private Function GetMetaData() As MetaData
        Return New MetaData() With {
            .Types = GetTypes(),
            .States = GetStates()
            }
    End Function

    Private Function GetTypes() As List(Of Models.Common.Type)
        Return _dataComponents.Types.GetTypes(TypTypen.UserStory, False, Nothing).ToList
    End Function

    Private Function GetStates() As List(Of Models.Common.State)
        Return _dataComponents.States.GetStates(StatuswerteTypen.UserStory, False).ToList
    End Function

    ''' <summary>
    ''' Wraps the query result in a new collection; assigning it through the Tasks setter moves the
    ''' CollectionChanged handler onto it.
    ''' </summary>
    Private Function GetTasks(storyId As System.Guid) As ObservableCollection(Of TaskData)
        Return New ObservableCollection(Of TaskData)(_dataComponents.Tasks.GetUserStoryTasks(storyId, Nothing))
    End Function

    ''' <summary>
    ''' Every Can* property here depends on HasStory or on the selected task, so this is raised
    ''' whenever either changes.
    ''' </summary>
    Private Sub OnActionsChanged()
        OnPropertyChanged(NameOf(CanSetRoadmap))
        OnPropertyChanged(NameOf(CanSetGoal))
        OnPropertyChanged(NameOf(CanSetChapter))
        OnPropertyChanged(NameOf(CanSetCustomer))
        OnPropertyChanged(NameOf(CanSetProject))
        OnPropertyChanged(NameOf(CanSetEmployment))
        OnPropertyChanged(NameOf(CanCreateTask))
        OnPropertyChanged(NameOf(CanCreateSubTask))
    End Sub

#Region "Roadmap"
    ''' <summary>
    ''' True only with a loaded story and a configured roadmap selection command; SetRoadmap checks
    ''' it before dereferencing _commands.
    ''' </summary>
    Public ReadOnly Property CanSetRoadmap As Boolean
        Get
            If Not HasStory Then Return False
            Return _commands?.GetSelectRoadmapCommand IsNot Nothing
        End Get
    End Property

    Public Sub SetRoadmap()
        If Not CanSetRoadmap Then Exit Sub

        ' A Nothing result means the selection was cancelled, and the story stays untouched and
        ' unmarked.
        Dim result = _commands.GetSelectRoadmapCommand.SelectRoadmap
        If result Is Nothing Then Exit Sub

        _story.RoadmapId = result.Id
        _story.RoadmapName = result.Name

        ' The name is passed explicitly because RoadmapName is a read-only property that the
        ' caller-name default in OnStoryChanged would not supply from here.
        OnStoryChanged(NameOf(RoadmapName))
    End Sub

    Public Sub RemoveRoadmap()
        If Not HasStory Then Exit Sub
        ' Clearing both Id and name makes the RoadmapName getter fall back to NotAssignedText.
        _story.RoadmapId = Nothing
        _story.RoadmapName = Nothing

        OnStoryChanged(NameOf(RoadmapName))
    End Sub
#End Region 'Roadmap

#Region "Goal"
    Public ReadOnly Property CanSetGoal As Boolean
        Get
            If Not HasStory Then Return False
            Return _commands?.GetSelectGoalCommand IsNot Nothing
        End Get
    End Property

    Public Sub SetGoal()
        If Not CanSetGoal Then Exit Sub

        Dim result = _commands.GetSelectGoalCommand.SelectGoal
        If result Is Nothing Then Exit Sub

        _story.GoalId = result.Id
        _story.GoalName = result.Name

        OnStoryChanged(NameOf(GoalName))
    End Sub

    Public Sub RemoveGoal()
        If Not HasStory Then Exit Sub
        _story.GoalId = Nothing
        _story.GoalName = Nothing

        OnStoryChanged(NameOf(GoalName))
    End Sub
#End Region 'Goal

#Region "Chapter"
    Public ReadOnly Property CanSetChapter As Boolean
        Get
            If Not HasStory Then Return False
            Return _commands?.GetSelectChapterCommand IsNot Nothing
        End Get
    End Property

    Public Sub SetChapter()
        If Not CanSetChapter Then Exit Sub

        Dim result = _commands.GetSelectChapterCommand.SelectChapter
        If result Is Nothing Then Exit Sub

        _story.ChapterId = result.Id
        _story.ChapterName = result.Name

        OnStoryChanged(NameOf(ChapterName))
    End Sub

    Public Sub RemoveChapter()
        If Not HasStory Then Exit Sub
        _story.ChapterId = Nothing
        _story.ChapterName = Nothing

        OnStoryChanged(NameOf(ChapterName))
    End Sub
#End Region 'Chapter

#Region "Customer"
    Public ReadOnly Property CanSetCustomer As Boolean
        Get
            If Not HasStory Then Return False
            Return _commands?.GetSelectCustomerCommand IsNot Nothing
        End Get
    End Property

    Public Sub SetCustomer()
        If Not CanSetCustomer Then Exit Sub

        Dim result = _commands.GetSelectCustomerCommand.SelectCustomer
        If result Is Nothing Then Exit Sub

        _story.CustomerId = result.CustomerUID
        _story.CustomerName = result.Name

        OnStoryChanged(NameOf(CustomerName))
    End Sub

    Public Sub RemoveCustomer()
        If Not HasStory Then Exit Sub
        _story.CustomerId = Nothing
        _story.CustomerName = Nothing

        OnStoryChanged(NameOf(CustomerName))
    End Sub
#End Region 'Customer

#Region "Project"
    Public ReadOnly Property CanSetProject As Boolean
        Get
            If Not HasStory Then Return False
            Return _commands?.GetSelectCustomerProjectCommand IsNot Nothing
        End Get
    End Property

    Public Sub SetProject()
        If Not CanSetProject Then Exit Sub

        ' The project choice is scoped to the story's current customer; with no customer set,
        ' Guid.Empty is passed.
        Dim result = _commands.GetSelectCustomerProjectCommand.GetProject(If(_story?.CustomerId, Guid.Empty))
        If result Is Nothing Then Exit Sub

        _story.ProjectId = result.ProjectUID
        _story.ProjectName = result.Name

        OnStoryChanged(NameOf(ProjectName))
    End Sub

    Public Sub RemoveProject()
        If Not HasStory Then Exit Sub
        _story.ProjectId = Nothing
        _story.ProjectName = Nothing

        OnStoryChanged(NameOf(ProjectName))
    End Sub
#End Region 'Project

#Region "Responsible"
    Public ReadOnly Property CanSetEmployment As Boolean
        Get
            If Not HasStory Then Return False
            Return _commands?.GetSelectEmploymentCommand IsNot Nothing
        End Get
    End Property

    Public Sub SetEmployment()
        If Not CanSetEmployment Then Exit Sub

        ' The result's EmploymentUID and EmployeeName become the story's responsible person.
        Dim result = _commands.GetSelectEmploymentCommand.GetEmployment(Nothing, True, Nothing, Nothing)
        If result Is Nothing Then Exit Sub

        _story.EmploymentId = result.EmploymentUID
        _story.EmploymentName = result.EmployeeName

        OnStoryChanged(NameOf(EmploymentName))
    End Sub

    Public Sub RemoveEmployment()
        If Not HasStory Then Exit Sub
        _story.EmploymentId = Nothing
        _story.EmploymentName = Nothing

        OnStoryChanged(NameOf(EmploymentName))
    End Sub
#End Region 'Responsible

#Region "Story"
    ''' <summary>
    ''' Replacing the story only raises notifications; it does not mark anything changed, so loading
    ''' a story never triggers an auto-save.
    ''' </summary>
    Public Property Story As UserStory
        Get
            Return _story
        End Get
        Set(value As UserStory)
            If Object.Equals(_story, value) Then Exit Property
            _story = value
            UserStoryOnPropertyChanged()
        End Set
    End Property
    Private _story As UserStory

    ''' <summary>
    ''' All story-backed properties read through _story, so each must be re-announced when the story
    ''' object is swapped or refreshed from outside, followed by the Can* flags.
    ''' </summary>
    Private Sub UserStoryOnPropertyChanged()
        OnPropertyChanged(NameOf(Story))
        OnPropertyChanged(NameOf(HasStory))
        OnPropertyChanged(NameOf(Name))
        OnPropertyChanged(NameOf(Color))
        OnPropertyChanged(NameOf(Marker))
        OnPropertyChanged(NameOf(Priority))
        OnPropertyChanged(NameOf(SortId))
        OnPropertyChanged(NameOf(SortPrefix))
        OnPropertyChanged(NameOf(StoryTyp))
        OnPropertyChanged(NameOf(StoryTemplate))
        OnPropertyChanged(NameOf(StoryId))
        OnPropertyChanged(NameOf(RtfText))
        OnPropertyChanged(NameOf(ExpenditureIntervall))
        OnPropertyChanged(NameOf(PlanExpenditure))
        OnPropertyChanged(NameOf(PlannedFrom))
        OnPropertyChanged(NameOf(PlannedUntil))
        OnPropertyChanged(NameOf(StateId))
        OnPropertyChanged(NameOf(TypeId))
        OnPropertyChanged(NameOf(RoadmapName))
        OnPropertyChanged(NameOf(GoalName))
        OnPropertyChanged(NameOf(ChapterName))
        OnPropertyChanged(NameOf(CustomerName))
        OnPropertyChanged(NameOf(ProjectName))
        OnPropertyChanged(NameOf(EmploymentName))

        OnActionsChanged()
    End Sub

    Public ReadOnly Property HasStory As Boolean
        Get
            Return _story IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Setters of the editable fields share one rule: with no story or an unchanged value they
    ''' exit, so no-op writes neither mark the story changed nor start an auto-save; OnStoryChanged
    ''' receives the property name through CallerMemberName.
    ''' </summary>
    Public Property Name As String
        Get
            Return _story?.Name
        End Get
        Set(value As String)
            If Not HasStory OrElse Object.Equals(_story.Name, value) Then Exit Property
            _story.Name = value
            OnStoryChanged()
        End Set
    End Property

    Public Property Color As Integer
        Get
            ' Without a story the getter returns -1, the same value new stories start with.
            Return If(_story?.Color, -1)
        End Get
        Set(value As Integer)
            If Not HasStory OrElse _story.Color = value Then Exit Property
            _story.Color = value
            OnStoryChanged()
        End Set
    End Property

    Public Property Marker As UserStoryMarker
        Get
            ' CType(Nothing, UserStoryMarker) is the enum's zero value, returned when no story is
            ' loaded.
            Return If(_story?.Marker, CType(Nothing, UserStoryMarker))
        End Get
        Set(value As UserStoryMarker)
            If Not HasStory OrElse _story.Marker = value Then Exit Property
            _story.Marker = value
            OnStoryChanged()
        End Set
    End Property

    Public Property Priority As UserStoryPriority
        Get
            Return If(_story?.Priority, UserStoryPriority.Keine)
        End Get
        Set(value As UserStoryPriority)
            If Not HasStory OrElse _story.Priority = value Then Exit Property
            _story.Priority = value
            OnStoryChanged()
        End Set
    End Property

    Public Property SortId As Integer
        Get
            Return If(_story?.SortId, 0)
        End Get
        Set(value As Integer)
            If Not HasStory OrElse _story.SortId = value Then Exit Property
            _story.SortId = value
            OnStoryChanged()
        End Set
    End Property

    Public Property SortPrefix As String
        Get
            Return _story?.SortPrefix
        End Get
        Set(value As String)
            If Not HasStory OrElse Object.Equals(_story.SortPrefix, value) Then Exit Property
            _story.SortPrefix = value
            OnStoryChanged()
        End Set
    End Property

    Public Property StoryTyp As UserStoryTyp
        Get
            Return If(_story?.Typ, CType(Nothing, UserStoryTyp))
        End Get
        Set(value As UserStoryTyp)
            If Not HasStory OrElse _story.Typ = value Then Exit Property
            _story.Typ = value
            OnStoryChanged()
        End Set
    End Property

    Public Property StoryTemplate As UserStoryTemplate
        Get
            Return If(_story?.Template, CType(Nothing, UserStoryTemplate))
        End Get
        Set(value As UserStoryTemplate)
            If Not HasStory OrElse _story.Template = value Then Exit Property
            _story.Template = value
            OnStoryChanged()
        End Set
    End Property

    Public Property StoryId As String
        Get
            Return _story?.StoryId
        End Get
        Set(value As String)
            If Not HasStory OrElse Object.Equals(_story.StoryId, value) Then Exit Property
            _story.StoryId = value
            OnStoryChanged()
        End Set
    End Property

    Public Property RtfText As String
        Get
            Return _story?.Text
        End Get
        Set(value As String)
            If Not HasStory OrElse Object.Equals(_story?.Text, value) Then Exit Property
            _story.Text = value
            OnStoryChanged()
        End Set
    End Property

    Public Property ExpenditureIntervall As UserStoryExpenditureIntervall
        Get
            ' Without a story the interval shows as Monthly and PlanExpenditure as 0, so the bound
            ' controls keep a value.
            Return If(_story?.ExpenditureIntervall, UserStoryExpenditureIntervall.Monthly)
        End Get
        Set(value As UserStoryExpenditureIntervall)
            If Not HasStory OrElse _story.ExpenditureIntervall = value Then Exit Property
            _story.ExpenditureIntervall = value
            OnStoryChanged()
        End Set
    End Property

    Public Property PlanExpenditure As Single
        Get
            Return If(_story?.PlannedExpenditure, 0F)
        End Get
        Set(value As Single)
            ' Exact Single comparison; any different value, however small the difference, counts
            ' as a change.
            If Not HasStory OrElse _story.PlannedExpenditure = value Then Exit Property
            _story.PlannedExpenditure = value
            OnStoryChanged()
        End Set
    End Property

    Public Property PlannedFrom As Nullable(Of Date)
        Get
            Return _story?.PlannedFrom
        End Get
        Set(value As Nullable(Of Date))
            If Not HasStory OrElse Object.Equals(_story.PlannedFrom, value) Then Exit Property
            _story.PlannedFrom = value
            OnStoryChanged()
        End Set
    End Property

    ''' <summary>
    ''' Goes through the property setter so clearing the date is marked changed and auto-saved like
    ''' any other edit.
    ''' </summary>
    Public Sub RemovePlannedFrom()
        PlannedFrom = Nothing
    End Sub

    Public Property PlannedUntil As Nullable(Of Date)
        Get
            Return _story?.PlannedUntil
        End Get
        Set(value As Nullable(Of Date))
            If Not HasStory OrElse Object.Equals(_story.PlannedUntil, value) Then Exit Property
            _story.PlannedUntil = value
            OnStoryChanged()
        End Set
    End Property

    Public Sub RemovePlannedUntil()
        PlannedUntil = Nothing
    End Sub

    Public Property StateId As Guid?
        Get
            Return _story?.StateId
        End Get
        Set(value As Guid?)
            If Not HasStory OrElse Object.Equals(_story.StateId, value) Then Exit Property
            _story.StateId = value
            OnStoryChanged()
        End Set
    End Property

    Public Property TypeId As Guid?
        Get
            Return _story?.TypeId
        End Get
        Set(value As Guid?)
            If Not HasStory OrElse Object.Equals(_story.TypeId, value) Then Exit Property
            _story.TypeId = value
            OnStoryChanged()
        End Set
    End Property

    ''' <summary>
    ''' Display names fall back to NotAssignedText both when no story is loaded and when the story's
    ''' name field is Nothing after a Remove call.
    ''' </summary>
    Public ReadOnly Property RoadmapName As String
        Get
            Return If(_story?.RoadmapName, NotAssignedText)
        End Get
    End Property

    Public ReadOnly Property GoalName As String
        Get
            Return If(_story?.GoalName, NotAssignedText)
        End Get
    End Property

    Public ReadOnly Property ChapterName As String
        Get
            Return If(_story?.ChapterName, NotAssignedText)
        End Get
    End Property

    Public ReadOnly Property CustomerName As String
        Get
            Return If(_story?.CustomerName, NotAssignedText)
        End Get
    End Property

    Public ReadOnly Property ProjectName As String
        Get
            Return If(_story?.ProjectName, NotAssignedText)
        End Get
    End Property

    Public ReadOnly Property EmploymentName As String
        Get
            Return If(_story?.EmploymentName, NotAssignedText)
        End Get
    End Property

    ''' <summary>
    ''' Central path for every story edit: register the change with the data components, flag
    ''' HasChanges, let the base class schedule saving, notify the binding, then tell the external
    ''' listener set by SelectedUserStoryChangedAsync. With no story loaded nothing happens.
    ''' </summary>
    Private Sub OnStoryChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyname As String = Nothing)
        If Not HasStory Then Exit Sub
        _dataComponents.UserStories.MarkAsChanged(_story)
        HasChanges = True
        OnSaveChanges()
        OnPropertyChanged(propertyname)

        ' Lets another view showing the same story refresh its bindings after an edit made here.
        _notifyContentChanged?.OnContentChanged()
    End Sub

#End Region 'Story

#Region "Tasks"
    Public Property DuplicateTask As Boolean
        Get
            Return _duplicateTask
        End Get
        Set(value As Boolean)
            If _duplicateTask = value Then Exit Property
            _duplicateTask = value
            OnPropertyChanged(NameOf(DuplicateTask))
        End Set
    End Property

    Public Event TasksChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' The optional parameters let this serve both as the CollectionChanged handler and as a direct
    ''' call from EditTask, where the collection itself does not change.
    ''' </summary>
    Private Sub OnTasksChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        RaiseEvent TasksChanged(Me, New EventArgs())
    End Sub

    Public Event SelectedTaskChanged(sender As Object, task As Models.TaskManagement.TaskData)

    Private Sub OnSelectedTaskChanged(task As Models.TaskManagement.TaskData)
        RaiseEvent SelectedTaskChanged(Me, task)
    End Sub

    ''' <summary>
    ''' Called by another editor of the same story; re-announces every story property so this view
    ''' shows the edited values.
    ''' </summary>
    Public Sub OnContentChanged() Implements INotifyContentChanged.OnContentChanged
        UserStoryOnPropertyChanged()
    End Sub

    Public Property SelectedTask As TaskData
        Get
            Return _selectedTask
        End Get
        Set(value As TaskData)
            ' Besides the property itself, selection affects IsTaskSelected and CanCreateSubTask,
            ' and listeners of SelectedTaskChanged get the new task.
            If Object.Equals(_selectedTask, value) Then Exit Property
            _selectedTask = value
            OnPropertyChanged(NameOf(SelectedTask))
            OnPropertyChanged(NameOf(IsTaskSelected))
            OnActionsChanged()
            OnSelectedTaskChanged(value)
        End Set
    End Property
    Private _selectedTask As TaskData

    Public ReadOnly Property IsTaskSelected As Boolean
        Get
            Return _selectedTask IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' The old collection is unhooked before the swap and the new one hooked afterwards, so only
    ''' the current collection forwards TasksChanged. Replacing the collection does not raise
    ''' TasksChanged itself; the first task, or Nothing for an empty list, becomes selected.
    ''' </summary>
    Public Property Tasks As ObservableCollection(Of TaskData)
        Get
            Return _tasks
        End Get
        Set(value As ObservableCollection(Of TaskData))
            If Object.Equals(_tasks, value) Then Exit Property
            If _tasks IsNot Nothing Then RemoveHandler _tasks.CollectionChanged, AddressOf OnTasksChanged
            _tasks = value
            OnPropertyChanged(NameOf(Tasks))
            If _tasks IsNot Nothing Then AddHandler _tasks.CollectionChanged, AddressOf OnTasksChanged
            SelectedTask = If(_tasks?.FirstOrDefault, Nothing)
        End Set
    End Property

    Public ReadOnly Property CanCreateTask As Boolean
        Get
            If Not HasStory Then Return False
            ' TryCast yields Nothing when the command system does not provide task creation, which
            ' makes this False instead of throwing.
            Return (TryCast(_commands, ICreateTaskCommandComponent))?.GetCreateTaskCommand(Nothing) IsNot Nothing
        End Get
    End Property

    Public Sub CreateTask()
        If Not CanCreateTask Then Exit Sub
        ' All current task ids of the story are handed to the create command as possible parents.
        Dim parentTasks As IEnumerable(Of Guid) = _tasks.Select(Function(s) s.TaskUID)
        Dim newTask As Models.Tasks.NewTaskData = GetTaskPreset(_duplicateTask)
        ' Returns False when creation did not happen, in which case the list and selection stay as
        ' they are.
        Dim created As Boolean = DirectCast(_commands, ICreateTaskCommandComponent).GetCreateTaskCommand(_dataComponents).CreateTask(newTask, parentTasks)
        If Not created Then Exit Sub
        ' The task is reloaded by the Id set in the preset so the list holds the stored version;
        ' Add raises TasksChanged and the new task becomes selected.
        Dim task As TaskData = _dataComponents.Tasks.GetTask(newTask.TaskOrFeedUID)
        _tasks.Add(task)
        SelectedTask = task
    End Sub

    Public ReadOnly Property CanCreateSubTask As Boolean
        Get
            ' A sub task needs the selected task as its parent, so creation alone is not enough.
            Return CanCreateTask AndAlso IsTaskSelected
        End Get
    End Property

    Public Sub CreateSubTask()

        If Not CanCreateSubTask Then Exit Sub
        Dim parentTasks As IEnumerable(Of Guid) = _tasks.Select(Function(s) s.TaskUID)
        ' Same flow as CreateTask, except the preset's parent is the selected task's id.
        Dim newTask As Models.Tasks.NewTaskData = GetTaskPreset(_duplicateTask, _selectedTask.TaskUID)
        Dim created As Boolean = DirectCast(_commands, ICreateTaskCommandComponent).GetCreateTaskCommand(Nothing).CreateTask(newTask, parentTasks)
        If Not created Then Exit Sub
        Dim task As TaskData = _dataComponents.Tasks.GetTask(newTask.TaskOrFeedUID)
        _tasks.Add(task)
        SelectedTask = task
    End Sub

    ''' <summary>
    ''' Overwritings collected from presets; GetTaskPreset applies them to every new task after its
    ''' defaults are filled in.
    ''' </summary>
    Public ReadOnly Property TaskPresetOverwritings As New TaskPresetOverwritingsCollection Implements ITaskPresetOverwritable.TaskPresetOverwritings


    ''' <summary>
    ''' With duplicate set the preset is built from the selected task and the user's employment id;
    ''' otherwise a fresh task gets a new Id and takes story, customer, project and editor from the
    ''' story, with the editor falling back to the current user when the story has no responsible.
    ''' The parent id is set in both cases, and overwritings run last so they override any of these
    ''' values.
    ''' </summary>
    Private Function GetTaskPreset(Optional duplicate As Boolean = False, Optional parentId As Guid? = Nothing) As Models.Tasks.NewTaskData
        Dim result As Models.Tasks.NewTaskData = Nothing
        Dim userEmploymentId As Guid? = GetUserEmploymentId()
        If duplicate Then
            result = New Models.Tasks.NewTaskData(_selectedTask, If(userEmploymentId, Guid.Empty))
        Else
            result = New Models.Tasks.NewTaskData() With {.TaskOrFeedUID = Guid.NewGuid()}
            result.CreatorEmploymentUID = If(userEmploymentId, Guid.Empty)
            result.StoryId = _story.Id
            result.CustomerUID = _story.CustomerId
            result.CustomerProjectUID = _story.ProjectId
            result.EditorUID = If(_story.EmploymentId, userEmploymentId)
            result.Kind = TaskArten.UserStory
        End If

        result.ParentTaskOrAnsweredFeedUID = parentId
        Me.TaskPresetOverwritings.ApplyOverwritings(result)

        Return result

    End Function

    Public Sub RemoveTask()
        If Not IsTaskSelected Then Exit Sub

        ' The task is deleted through the data components first, then removed from the list, which
        ' raises TasksChanged.
        _dataComponents.Tasks.Delete(_selectedTask)
        _tasks.Remove(_selectedTask)

        ' A task removal counts as a change of the story, so it starts the same save path as field
        ' edits.
        HasChanges = True
        OnSaveChanges()

        ' Selection moves to the first remaining task, or Nothing when the list is empty.
        SelectedTask = _tasks?.FirstOrDefault
    End Sub

    Public ReadOnly Property CanEditTask As Boolean
        Get
            ' Requires a selected task and an edit command; it does not check HasStory.
            Return IsTaskSelected AndAlso (TryCast(_commands, IEditTaskCommandComponent))?.GetEditTaskCommand(Nothing) IsNot Nothing
        End Get
    End Property

    Public Sub EditTask()
        If Not CanEditTask Then Exit Sub
        Dim parentTasks As IEnumerable(Of Guid) = _tasks.Select(Function(s) s.TaskUID)
        Dim edited As Boolean = DirectCast(_commands, IEditTaskCommandComponent).GetEditTaskCommand(Nothing).EditTask(_selectedTask.TaskUID, parentTasks, TaskArten.UserStory)
        If Not edited Then Exit Sub

        ' After a successful edit the stored task is reloaded and copied into the existing
        ' instance, so the list entry and the selection keep their object identity.
        Dim task As TaskData = _dataComponents.Tasks.GetTask(_selectedTask.TaskUID)
        If task Is Nothing Then Exit Sub
        _selectedTask.CopyFrom(task)

        ' Copying values in place raises no CollectionChanged, so TasksChanged is raised here
        ' directly.
        OnTasksChanged()
    End Sub
#End Region 'Tasks

#Region "CreateUserStory"

    ''' <summary>
    ''' The increment sits inside Try and the decrement in Finally, so BusyOperations returns to its
    ''' previous value even when creation throws.
    ''' </summary>
    Public Async Function CreateUserStory(Optional preset As CreateUserStoryPreset = Nothing) As Task
        Try
            BusyOperations += 1
            ' The story and its metadata are built on a background task; the bound properties are
            ' assigned only after the Await.
            Dim newStory = Await Task.Factory.StartNew(Function() Tuple.Create(GetNewUserStory(preset), GetMetaData()))
            ' The new story is added to the data components before it is shown, so later
            ' MarkAsChanged and SaveChanges calls find it.
            If newStory.Item1 IsNot Nothing Then _dataComponents.UserStories.Add(newStory.Item1)
            ' Preset overwritings are appended to those already held, not replacing them.
            If preset IsNot Nothing Then Me.TaskPresetOverwritings.Append(preset.TaskPresetOverwritings)

            Story = newStory.Item1
            SetMetaData(newStory.Item2)
            ' A new story has no tasks, so a fresh empty collection replaces the previous story's
            ' list and clears the selection.
            Tasks = New ObservableCollection(Of TaskData)

            If _story IsNot Nothing Then Await Participants.LoadParticipantsAsync(ParticipantObjectTyp.UserStory, _story.Id)
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorCreatingUserStory)
        Finally
            BusyOperations -= 1
        End Try
    End Function

#End Region 'CreateUserStory

    ''' <summary>
    ''' The listener is replaced after loading, also by Nothing, which detaches a listener from an
    ''' earlier story.
    ''' </summary>
    Public Async Function SelectedUserStoryChangedAsync(story As Models.TaskManagement.UserStory, Optional notifyContentChanged As INotifyContentChanged = Nothing) As Task
        Await OpenUserStory(story)
        _notifyContentChanged = notifyContentChanged
    End Function

    Private _notifyContentChanged As INotifyContentChanged

    Public Async Function OpenUserStory(id As System.Guid) As Task
        Try
            BusyOperations += 1
            ' Story, metadata and tasks are queried together on one background task and applied
            ' afterwards in this order.
            Dim userStory = Await Task.Factory.StartNew(Function() Tuple.Create(_dataComponents.UserStories.GetUserStory(id), GetMetaData(), GetTasks(id)))

            Story = userStory.Item1
            SetMetaData(userStory.Item2)
            Tasks = userStory.Item3

            ' Participants are loaded only when the query returned a story; the metadata and task
            ' list are still applied otherwise.
            If _story IsNot Nothing Then Await Participants.LoadParticipantsAsync(ParticipantObjectTyp.UserStory, _story.Id)
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingUserStory)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Public Async Function OpenUserStory(story As Models.TaskManagement.UserStory) As Task
        Try
            BusyOperations += 1
            ' Exiting here still runs Finally, so the busy counter stays balanced for a Nothing
            ' argument.
            If story Is Nothing Then Exit Function
            ' The given story object is used as is; only metadata and tasks are queried.
            Dim userStory = Await Task.Factory.StartNew(Function() Tuple.Create(story, GetMetaData(), GetTasks(story.Id)))

            Me.Story = userStory.Item1
            SetMetaData(userStory.Item2)
            Tasks = userStory.Item3

            If _story IsNot Nothing Then Await Participants.LoadParticipantsAsync(ParticipantObjectTyp.UserStory, _story.Id)
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingUserStory)
        Finally
            BusyOperations -= 1
        End Try
    End Function


    ''' <summary>
    ''' Writes all pending changes of the data components on a background task; failures are
    ''' reported through HandleException instead of propagating.
    ''' </summary>
    Public Async Function SaveAsync() As Task
        Try
            BusyOperations += 1
            Await Task.Factory.StartNew(Sub() _dataComponents.SaveChanges())
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorSavingData)
        Finally
            BusyOperations -= 1
        End Try
    End Function


    Public Overrides Sub Dispose()
        MyBase.Dispose()

        ' Unhooks the forwarding handler from the current task collection after the base class is
        ' disposed.
        If _tasks IsNot Nothing Then RemoveHandler _tasks.CollectionChanged, AddressOf OnTasksChanged

    End Sub
End Class
End Namespace
