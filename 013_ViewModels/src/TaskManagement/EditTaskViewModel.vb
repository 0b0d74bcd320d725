' Holds one task open for editing. It owns a data context made by the factory it is given, the
' task repository, many injected selection and edit commands, and two child view models built from
' that repository: notes and a reminder. Property-change events from the children are passed on,
' so their unsaved-change flags fold into one HasUnsavedChanges flag and their IsBusy flips move a
' shared BusyOperations counter. Assigning Task raises a notification for every Task-prefixed
' wrapper. When a lookup list is swapped, the current selection and the task's own unsaved flag
' are put back. Construct first, then assign Task, then call Dispose to detach the handlers and
' close the context.
Option Explicit On
Option Infer On

Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.TaskManagement
Imports ViewModels.Assistent.WorkTime
Imports ViewModels.CustomerManagement
Imports ViewModels.EventManagement.Commands
Imports ViewModels.IO
Imports ViewModels.IO.Commands
Imports ViewModels.MeetingManagement
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Notes
Imports ViewModels.Pins
Imports ICS.ICSFileFormat

Namespace TaskManagement
    Partial Public Class EditTaskViewModel
        Inherits ViewModelBase
        Implements IDisposable

        ''' <summary>
        ''' Made once in the constructor from the factory and disposed in Dispose, so it lives
        ''' exactly as long as this instance.
        ''' </summary>
        Private _context As Lorvator.DataModels.HumanResources.Entities
        ''' <summary>
        ''' The employment passed to the notes child when it is built.
        ''' </summary>
        Private _employmentUID As Guid
        ''' <summary>
        ''' Never Nothing after construction, because the constructor puts an empty array in place
        ''' of a missing argument.
        ''' </summary>
        Private _filterFactories As IEnumerable(Of Guid)
        ''' <summary>
        ''' Never Nothing after construction, because the constructor puts an empty array in place
        ''' of a missing argument.
        ''' </summary>
        Private _filterDepartments As IEnumerable(Of Guid)
        ''' <summary>
        ''' Required by the constructor; its Notes and Reminders members feed the two child view
        ''' models.
        ''' </summary>
        Private _repository As ITaskUnitOfWork
        Private _exceptionHandler As Services.IExceptionHandler
        Private _enumNamesServcie As Services.IEnumNamesService
        Private _localizationService As Services.IViewModelStringsService
        Private _notesViewModel As NotesViewModel
        ''' <summary>
        ''' Its HasUnsavedChanges and IsBusy notifications are relayed through
        ''' RemindersViewModel_PropertyChanged.
        ''' </summary>
        Private _reminder As Common.EditReminderViewModel
        ''' <summary>
        ''' Starts at TypTypen.Tasks, and the setter raises a notification only on a real change.
        ''' </summary>
        Private _typesType As TypTypen = TypTypen.Tasks
        ''' <summary>
        ''' Optional. Every use checks it for Nothing, both when subscribing and when unsubscribing.
        ''' </summary>
        Private _feedsCounts As Feeds.FeedsCountViewModel

        ''' <summary>
        ''' Only contextFactory and tasksRepository are checked. Every other argument is stored as
        ''' given, so the optional commands stay Nothing unless the caller passes them.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities),
                       tasksRepository As ITaskUnitOfWork,
                       exceptionHandler As Services.IExceptionHandler,
                       enumNamesService As Services.IEnumNamesService,
                       employmentUID As Guid,
                       progId As Integer,
                       factories As IEnumerable(Of Guid),
                       departments As IEnumerable(Of Guid),
                       searchableTasks As IEnumerable(Of Guid),
                       editCategoriesCommand As Common.IEditCategoriesCommand,
                       editGroupsCommand As Common.IEditGroupsCommand,
                       loadRtfCommand As ILoadRtfFromFileCommand,
                       saveRtfCommand As ISaveRtfToFileCommand,
                       editRtfCommand As IEditRtfTextCommand,
                       showCustomerInfoCommand As ViewModels.CustomerManagement.IShowCustomerInfoCommand,
                       selectEditorCommand As Tasks.ISelectEditorCommand,
                       selectSprintCommand As Tasks.ISelectSprintCommand,
                       createNoteCommand As ICreateNoteCommand,
                       Optional selectCustomerResultCommand As ViewModels.CustomerManagement.ISelectCustomerResultCommand = Nothing,
                       Optional localizationService As Services.IViewModelStringsService = Nothing,
                       Optional getRtfTemplatesCommand As Common.Commands.IGetRtfTemplatesCommand = Nothing,
                       Optional editPinsCommand As IEditPinsCommand = Nothing,
                       Optional feedsCounts As Feeds.FeedsCountViewModel = Nothing,
                       Optional selectEmploymentCommand As Employees.Command.ISelectEmploymentCommand = Nothing,
                       Optional selectTeamCommand As Organization.Commands.ISelectTeamCommand = Nothing,
                       Optional tagsCommand As ITagsCommand = Nothing,
                       Optional editContextsCommand As IEditContextsCommand = Nothing,
                       Optional editTypesCommand As Common.IEditTypesCommand = Nothing,
                       Optional editStates As Common.IEditStatesCommand = Nothing,
                       Optional printTaskCommand As Tasks.IPrintTaskCommand = Nothing,
                       Optional selectContextCommand As ISelectContextCommand = Nothing,
                       Optional selectMeetingCommand As ViewModels.MeetingManagement.Commands.ISearchMeetingCommand = Nothing,
                       Optional selectCustomerCommand As ViewModels.CustomerManagement.ISelectCustomerCommand = Nothing,
                       Optional selectContactPersonCommand As ViewModels.CustomerManagement.ISelectCustomerContactPersonCommand = Nothing,
                       Optional selectTaskCommand As ISelectTaskCommand = Nothing,
                       Optional selectProjectCommand As ISelectProjectCommand = Nothing,
                       Optional searchEventCommand As ISearchEventCommand = Nothing,
                       Optional selectCustomerProjectCommand As ViewModels.CustomerManagement.ISelectCustomerProjectCommand = Nothing,
                       Optional editStatesCommand As Common.IEditStatesCommand = Nothing,
                       Optional editNoteCommand As IEditNoteCommand = Nothing,
                       Optional printNoteCommand As IPrintNoteCommand = Nothing,
                       Optional selectParentNoteCommand As ISelectParentNoteCommand = Nothing,
                       Optional getEmploymentCommand As Employees.IGetEmploymentCommand = Nothing)
            ' Both checks run before the factory is invoked, so a failed construction never
            ' creates a context that would need disposing.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            If tasksRepository Is Nothing Then
                Throw New ArgumentNullException(NameOf(tasksRepository))
            End If

            _contextFactory = contextFactory
            ' The factory is invoked exactly once. The resulting context belongs to this instance
            ' and is disposed in Dispose.
            _context = contextFactory.Invoke()
            _repository = tasksRepository
            _exceptionHandler = exceptionHandler
            _enumNamesServcie = enumNamesService
            _localizationService = localizationService
            ' If(a, b) returns b only when a is Nothing, so later code can enumerate the filters
            ' without a null check.
            _filterFactories = If(factories, New Guid() {})
            _filterDepartments = If(departments, New Guid() {})
            _employmentUID = employmentUID
            _progId = progId
            ' Unlike the two filters, no default is given here, so this field can remain Nothing.
            _searchableTasks = searchableTasks
            _editCategoriesCommand = editCategoriesCommand
            _loadRtfCommand = loadRtfCommand
            _saveRtfCommand = saveRtfCommand
            _editRtfCommand = editRtfCommand
            _showCustomerInfoCommand = showCustomerInfoCommand
            _selectEditorCommand = selectEditorCommand
            _notesViewModel = NotesViewModel
            _selectSprintCommand = selectSprintCommand
            _selectCustomerResultCommand = selectCustomerResultCommand
            _selectEmploymentCommand = selectEmploymentCommand
            _selectTeamCommand = selectTeamCommand
            _tagsCommand = tagsCommand
            _editContexts = editContextsCommand
            _editTypes = editTypesCommand
            _printTaskCommand = printTaskCommand
            _selectContextCommand = selectContextCommand
            _selectMeetingCommand = selectMeetingCommand
            _selectCustomerCommand = selectCustomerCommand
            _selectContactPersonCommand = selectContactPersonCommand
            _selectTaskCommand = selectTaskCommand
            _searchEventCommand = searchEventCommand
            _getRtfTemplatesCommand = getRtfTemplatesCommand
            _selectCustomerProjectCommand = selectCustomerProjectCommand
            _selectProjectCommand = selectProjectCommand
            _editStates = editStatesCommand
            _editPinsCommand = editPinsCommand

            ' The notes child is built only after the shared services and commands are known, and
            ' its data comes from the repository's Notes member. The last three arguments are
            ' passed as Nothing.
            _notesViewModel = New Notes.NotesViewModel(_repository.Notes, employmentUID, exceptionHandler, createNoteCommand, enumNamesService, editRtfCommand, loadRtfCommand, saveRtfCommand, getRtfTemplatesCommand, editNoteCommand, printNoteCommand, localizationService, selectParentNoteCommand, getEmploymentCommand, Nothing, Nothing, Nothing)
            ' The NotesViewModel property returns the field assigned on the line above, so the
            ' handler attaches to the newly built child.
            AddHandler NotesViewModel.PropertyChanged, AddressOf NotesViewModel_PropertyChanged

            ' The reminder child works on the repository's Reminders member and shares the same
            ' name, error and localization services.
            _reminder = New Common.EditReminderViewModel(_repository.Reminders, enumNamesService, exceptionHandler, localizationService)
            AddHandler _reminder.PropertyChanged, AddressOf RemindersViewModel_PropertyChanged

            _feedsCounts = feedsCounts
            ' The subscription is made only when a feeds-count view model was supplied, and
            ' Dispose checks for Nothing the same way.
            If _feedsCounts IsNot Nothing Then
                AddHandler feedsCounts.PropertyChanged, AddressOf FeedsCounts_PropertyChanged
            End If
        End Sub

        ''' <summary>
        ''' Only "HasChanges" is forwarded, re-raised as HasUnsavedChanges so bindings on the
        ''' combined flag refresh. The literal must match the child's property name exactly, or the
        ''' relay stays silent.
        ''' </summary>
        Private Sub NotesViewModel_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "HasChanges"
                    OnPropertyChanged(NameOf(HasUnsavedChanges))
            End Select
        End Sub

        ''' <summary>
        ''' Two kinds of notification are handled here. An unsaved-change notice is re-raised on the
        ''' combined flag. An IsBusy notice moves the shared counter: for example, the reminder
        ''' turning busy adds 1 and turning idle subtracts 1, so the net is 0. The counter stays
        ''' balanced only while every true notification is followed by a false one.
        ''' </summary>
        Private Sub RemindersViewModel_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "HasUnsavedChanges"
                    OnPropertyChanged(NameOf(HasUnsavedChanges))
                Case "IsBusy"
                    BusyOperations += If(_reminder.IsBusy, 1, -1)
            End Select
        End Sub

        ''' <summary>
        ''' Uses the same busy-counter rule as the reminder handler. The counter is read only from
        ''' the feeds child's current IsBusy at the moment of the event.
        ''' </summary>
        Private Sub FeedsCounts_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "IsBusy"
                    BusyOperations += If(_feedsCounts.IsBusy, 1, -1)
            End Select
        End Sub

        ''' <summary>
        ''' The task's own edits, its notes' and its reminder's, in one flag for the screen.
        ''' </summary>
        Public ReadOnly Property HasUnsavedChanges As Boolean
            Get
                ' The children are checked for Nothing before they are read. For example, if the
                ' task itself is unchanged, the notes have changes and the reminder is unchanged,
                ' the result is True.
                Return _taskHasUnsavedChanges OrElse (_notesViewModel IsNot Nothing AndAlso _notesViewModel.HasChanges) OrElse (_reminder IsNot Nothing AndAlso _reminder.HasUnsavedChanges)
            End Get
        End Property

        ''' <summary>
        ''' Holds the task's own edit flag, apart from the children's flags.
        ''' </summary>
        Public Property TaskHasUnsavedChanges As Boolean
            Get
                Return _taskHasUnsavedChanges
            End Get
            Set(value As Boolean)
                ' Equal values are ignored, so setting the same flag twice raises nothing.
                If _taskHasUnsavedChanges <> value Then
                    _taskHasUnsavedChanges = value
                    OnPropertyChanged(NameOf(TaskHasUnsavedChanges))
                    ' The combined flag is raised as well, because it reads this field.
                    OnPropertyChanged(NameOf(HasUnsavedChanges))
                End If
            End Set
        End Property

        Public ReadOnly Property CreateActionCommand As DelegatedCommand
            Get
                ' Created when the field is declared. The Task setter calls ConditionsChanged on
                ' it so its can-execute state follows the loaded task.
                Return _CreateActionCommand
            End Get
        End Property

        ''' <summary>
        ''' Detaches the handlers on the children and closes the data context.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' The flag makes a second call return at once, so the handlers are not removed twice
            ' and the context is not disposed twice.
            If disposedValue Then Return
            RemoveHandler _notesViewModel.PropertyChanged, AddressOf NotesViewModel_PropertyChanged
            RemoveHandler _reminder.PropertyChanged, AddressOf RemindersViewModel_PropertyChanged
            If _feedsCounts IsNot Nothing Then RemoveHandler _feedsCounts.PropertyChanged, AddressOf FeedsCounts_PropertyChanged
            ' The context came from the factory in the constructor. After this line the instance
            ' has no usable data context.
            _context.Dispose()
            disposedValue = True
        End Sub

#Region "Task"
#Region "Properties"
#Region "General"
        Public ReadOnly Property NotesViewModel As NotesViewModel
            Get
                Return _notesViewModel
            End Get
        End Property

        Public ReadOnly Property ReminderViewModel As Common.EditReminderViewModel
            Get
                Return _reminder
            End Get
        End Property

        ''' <summary>
        ''' Starts at TypTypen.Tasks, and a notification is raised only when the value actually
        ''' changes.
        ''' </summary>
        Public Property TypesType As TypTypen
            Get
                Return _typesType
            End Get
            Set(value As TypTypen)
                If _typesType <> value Then
                    _typesType = value
                    OnPropertyChanged(NameOf(TypesType))
                End If
            End Set
        End Property

        Public ReadOnly Property FeedsCountViewModel As Feeds.FeedsCountViewModel
            Get
                Return _feedsCounts
            End Get
        End Property
#End Region

#Region "Detail Data"
        Private _factories As New List(Of Models.Common.NameValuePair(Of Guid))
        ''' <summary>
        ''' The setter is Private, so only this class replaces the list. The list is compared with
        ''' Equals(Object, Object), which for List means the same instance. A new list with the same
        ''' items still counts as a change.
        ''' </summary>
        Public Property Factories As List(Of Models.Common.NameValuePair(Of Guid))
            Get
                Return _factories
            End Get
            Private Set(value As List(Of Models.Common.NameValuePair(Of Guid)))
                If Not Equals(_factories, value) Then
                    ' The selection and the unsaved flag are saved before the swap, because a
                    ' control bound to the list may write a different selection back while the
                    ' list changes.
                    Dim previousFactoryUID = TaskFactoryUID
                    Dim unsavedChangesBeforeChange = _taskHasUnsavedChanges
                    _factories = value
                    OnPropertyChanged(NameOf(Factories))
                    ' Putting the old UID back through the property setter undoes any such
                    ' write-back. For example, factory G1 selected, then the list is reloaded,
                    ' then G1 is assigned again.
                    TaskFactoryUID = previousFactoryUID
                    ' This must run after the selection is restored, so that reloading a list is
                    ' never counted as the user's edit.
                    TaskHasUnsavedChanges = unsavedChangesBeforeChange
                End If
            End Set
        End Property

        Private _departments As New List(Of Models.Common.NameValuePair(Of Guid))
        ''' <summary>
        ''' Follows the same save, swap and restore order as Factories, guarding TaskDepartmentUID
        ''' and the unsaved flag.
        ''' </summary>
        Public Property Departments As List(Of Models.Common.NameValuePair(Of Guid))
            Get
                Return _departments
            End Get
            Private Set(value As List(Of Models.Common.NameValuePair(Of Guid)))
                If Not Equals(_departments, value) Then
                    Dim previousDepartmentUID = TaskDepartmentUID
                    Dim unsavedChangesBeforeChange = _taskHasUnsavedChanges
                    _departments = value
                    OnPropertyChanged(NameOf(Departments))
                    TaskDepartmentUID = previousDepartmentUID
                    TaskHasUnsavedChanges = unsavedChangesBeforeChange
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty read-only collection, so bindings never read Nothing before the first
        ''' load.
        ''' </summary>
        Private _states As New ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid))(New Models.Common.NameValuePair(Of Guid)() {})
        ''' <summary>
        ''' Uses the same swap pattern. Restoring TaskStateUID after the swap keeps the task's state
        ''' selection across a reload.
        ''' </summary>
        Public Property States As ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid))
            Get
                Return _states
            End Get
            Private Set(value As ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid)))
                If Not Equals(_states, value) Then
                    Dim previousStateUID = TaskStateUID
                    Dim unsavedChangesBeforeChange = _taskHasUnsavedChanges
                    _states = value
                    OnPropertyChanged(NameOf(States))
                    TaskStateUID = previousStateUID
                    TaskHasUnsavedChanges = unsavedChangesBeforeChange
                End If
            End Set
        End Property

        Private _kinds As IEnumerable(Of Models.Common.NameValuePair(Of TaskArten)) = New List(Of Models.Common.NameValuePair(Of TaskArten))
        ''' <summary>
        ''' This setter is Public, unlike most lookup lists here, but it still restores TaskKind and
        ''' the unsaved flag after the swap.
        ''' </summary>
        Public Property Kinds As IEnumerable(Of Models.Common.NameValuePair(Of TaskArten))
            Get
                Return _kinds
            End Get
            Set(value As IEnumerable(Of Models.Common.NameValuePair(Of TaskArten)))
                If Not Equals(_kinds, value) Then
                    Dim previousValue = TaskKind
                    Dim unsavedChangesBeforeChange = _taskHasUnsavedChanges
                    _kinds = value
                    OnPropertyChanged(NameOf(Kinds))
                    TaskKind = previousValue
                    TaskHasUnsavedChanges = unsavedChangesBeforeChange
                End If
            End Set
        End Property

        Private _markers As New List(Of Models.Common.NameValuePair(Of TaskMarkierungen))
        ''' <summary>
        ''' Restores TaskMarker and the unsaved flag after the list is swapped, in the same order as
        ''' the other lookup lists.
        ''' </summary>
        Public Property Markers As List(Of Models.Common.NameValuePair(Of TaskMarkierungen))
            Get
                Return _markers
            End Get
            Private Set(value As List(Of Models.Common.NameValuePair(Of TaskMarkierungen)))
                If Not Equals(_markers, value) Then
                    Dim preVal = TaskMarker
                    Dim chg = _taskHasUnsavedChanges
                    _markers = value
                    OnPropertyChanged(NameOf(Markers))
                    TaskMarker = preVal
                    TaskHasUnsavedChanges = chg
                End If
            End Set
        End Property

        Private _notificationLevels As New List(Of Models.Common.NameValuePair(Of NotificationLevel))
        ''' <summary>
        ''' Restores TaskNotifyLevel and then the unsaved flag after a swap.
        ''' </summary>
        Public Property NotificationLevels As List(Of Models.Common.NameValuePair(Of NotificationLevel))
            Get
                Return _notificationLevels
            End Get
            Private Set(value As List(Of Models.Common.NameValuePair(Of NotificationLevel)))
                If Not Equals(_notificationLevels, value) Then
                    Dim preVal = TaskNotifyLevel
                    Dim chg = _taskHasUnsavedChanges
                    _notificationLevels = value
                    OnPropertyChanged(NameOf(NotificationLevels))
                    TaskNotifyLevel = preVal
                    TaskHasUnsavedChanges = chg
                End If
            End Set
        End Property

        Private _priorities As New List(Of Models.Common.NameValuePair(Of TaskPrioritäten))
        ''' <summary>
        ''' Public setter. It keeps TaskPriority and the unsaved flag across a reload in the same
        ''' way.
        ''' </summary>
        Public Property Priorities As List(Of Models.Common.NameValuePair(Of TaskPrioritäten))
            Get
                Return _priorities
            End Get
            Set(value As List(Of Models.Common.NameValuePair(Of TaskPrioritäten)))
                If Not Equals(_priorities, value) Then
                    Dim preVal = TaskPriority
                    Dim chg = _taskHasUnsavedChanges
                    _priorities = value
                    OnPropertyChanged(NameOf(Priorities))
                    TaskPriority = preVal
                    TaskHasUnsavedChanges = chg
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts empty, like States, and restores TaskTypeUID after each swap.
        ''' </summary>
        Private _types As New ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid))(New Models.Common.NameValuePair(Of Guid)() {})
        Public Property Types As ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid))
            Get
                Return _types
            End Get
            Private Set(value As ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid)))
                If Not Equals(_types, value) Then
                    Dim previousTypeUID = TaskTypeUID
                    Dim unsavedChangesBeforeChange = _taskHasUnsavedChanges
                    _types = value
                    OnPropertyChanged(NameOf(Types))
                    TaskTypeUID = previousTypeUID
                    TaskHasUnsavedChanges = unsavedChangesBeforeChange
                End If
            End Set
        End Property
#End Region

#Region "Customer"
        ''' <summary>
        ''' A fixed list of two entries with literal labels. These labels do not go through the
        ''' localization service.
        ''' </summary>
        Private _customerQuickSearchOptions As IEnumerable(Of Models.Common.NameValuePair(Of CustomerQuickSearchOptions)) = New List(Of Models.Common.NameValuePair(Of CustomerQuickSearchOptions)) From {
            New Models.Common.NameValuePair(Of CustomerQuickSearchOptions)("Email", CustomerQuickSearchOptions.Email),
            New Models.Common.NameValuePair(Of CustomerQuickSearchOptions)("Telefon", CustomerQuickSearchOptions.Telefone)
        }

        Public ReadOnly Property AvailableCustomerQuickSearchOptions As IEnumerable(Of Models.Common.NameValuePair(Of CustomerQuickSearchOptions))
            Get
                Return _customerQuickSearchOptions
            End Get
        End Property
#End Region
#End Region

#Region "Task"
        Private _taskUID As Guid
        Private _task As TaskData
        ''' <summary>
        ''' Equals(Object, Object) is true for the same instance, so assigning the task already
        ''' loaded raises nothing and skips the steps below.
        ''' </summary>
        Public Property Task As TaskData
            Get
                Return _task
            End Get
            Set(value As TaskData)
                If Not Equals(_task, value) Then
                    _task = value

                    ' Every wrapper reads through _task, so all of them must be raised after a
                    ' swap, or bound fields would keep showing the old task.
                    OnPropertyChanged(NameOf([Task]))
                    OnPropertyChanged(NameOf(TaskAssistentUID))
                    OnPropertyChanged(NameOf(TaskColor))
                    OnPropertyChanged(NameOf(TaskContextUID))
                    OnPropertyChanged(NameOf(TaskCreatedAt))
                    OnPropertyChanged(NameOf(TaskCreationDay))
                    OnPropertyChanged(NameOf(TaskDeadline))
                    OnPropertyChanged(NameOf(TaskDepartmentUID))
                    OnPropertyChanged(NameOf(TaskEmploymentUID))
                    OnPropertyChanged(NameOf(TaskEventUID))
                    OnPropertyChanged(NameOf(TaskFactoryUID))
                    OnPropertyChanged(NameOf(TaskHasCustomer))
                    OnPropertyChanged(NameOf(TaskHasDeadline))
                    OnPropertyChanged(NameOf(TaskHasReminder))
                    OnPropertyChanged(NameOf(TaskHTMLText))
                    OnPropertyChanged(NameOf(TaskId))
                    OnPropertyChanged(NameOf(TaskIdPrefix))
                    OnPropertyChanged(NameOf(TaskMarker))
                    OnPropertyChanged(NameOf(TaskName))
                    OnPropertyChanged(NameOf(TaskNotifyLevel))
                    OnPropertyChanged(NameOf(TaskObserverUID))
                    OnPropertyChanged(NameOf(TaskParentUID))
                    OnPropertyChanged(NameOf(TaskPlannedDays))
                    OnPropertyChanged(NameOf(TaskPlannedDuration))
                    OnPropertyChanged(NameOf(TaskPrice))
                    OnPropertyChanged(NameOf(TaskPriority))
                    OnPropertyChanged(NameOf(TaskPrivacy))
                    OnPropertyChanged(NameOf(TaskProjectUID))
                    OnPropertyChanged(NameOf(TaskRealDays))
                    OnPropertyChanged(NameOf(TaskRealDuration))
                    OnPropertyChanged(NameOf(TaskReminderAt))
                    OnPropertyChanged(NameOf(TaskRTFText))
                    OnPropertyChanged(NameOf(TaskSprintSortId))
                    OnPropertyChanged(NameOf(TaskStars))
                    OnPropertyChanged(NameOf(TaskStateUID))
                    OnPropertyChanged(NameOf(TaskStep))
                    OnPropertyChanged(NameOf(TaskTeamUID))
                    OnPropertyChanged(NameOf(TaskText))
                    OnPropertyChanged(NameOf(TaskTicketId))
                    OnPropertyChanged(NameOf(TaskTypeUID))
                    OnPropertyChanged(NameOf(TaskKind))

                    ' IsTaskSelected follows whether a task is loaded, including when Task is set
                    ' back to Nothing.
                    IsTaskSelected = value IsNot Nothing

                    'Damit derCreateActionCommand auftaucht
                    CreateActionCommand.ConditionsChanged()

                    'Force task context name to be set
                    SetTaskContextName()
                End If
            End Set
        End Property

        Private _isTaskSelected As Boolean

#Region "Task Properties"
        Private _taskAssistentName As String
        ''' <summary>
        ''' Typical wrapper: the getter gives Nothing when no task is loaded. The setter ignores
        ''' writes while no task is loaded and when the value is unchanged, and hands each real
        ''' change to OnTaskChanged.
        ''' </summary>
        Public Property TaskAssistentUID As Guid?
            Get
                Return _task?.AssistentUID
            End Get
            Set(value As Guid?)
                If _task IsNot Nothing AndAlso Me.IsDifferent(_task.AssistentUID, value) Then
                    _task.AssistentUID = value
                    OnTaskChanged(NameOf(TaskAssistentUID))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns -1 when no task is loaded, so a binding always gets an Integer.
        ''' </summary>
        Public Property TaskColor As Integer
            Get
                Return If(_task?.Color, -1)
            End Get
            Set(value As Integer)
                If _task IsNot Nothing AndAlso _task.Color <> value Then
                    _task.Color = value
                    OnTaskChanged(NameOf(TaskColor))
                End If
            End Set
        End Property

        Public Property TaskName As String
            Get
                Return _task?.Name
            End Get
            Set(value As String)
                ' String.Equals compares ordinally. A change of case counts as an edit, and
                ' Nothing differs from an empty string.
                If _task IsNot Nothing AndAlso Not String.Equals(_task.Name, value) Then
                    _task.Name = value
                    OnTaskChanged(NameOf(TaskName))
                End If
            End Set
        End Property

        Public Property TaskIdPrefix As String
            Get
                Return _task?.IdPrefix
            End Get
            Set(value As String)
                If _task IsNot Nothing AndAlso Not String.Equals(_task.IdPrefix, value) Then
                    _task.IdPrefix = value
                    OnTaskChanged(NameOf(TaskIdPrefix))
                End If
            End Set
        End Property

        Public Property TaskId As Integer
            Get
                ' Returns 0 when no task is loaded. The setter writes only when a task exists and
                ' the Id differs.
                Return If(_task?.Id, 0)
            End Get
            Set(value As Integer)
                If _task IsNot Nothing AndAlso _task.Id <> value Then
                    _task.Id = value
                    OnTaskChanged(NameOf(TaskId))
                End If
            End Set
        End Property

        Public Property TaskStars As Integer
            Get
                Return If(_task?.Stars, 0)
            End Get
            Set(value As Integer)
                If _task IsNot Nothing AndAlso _task.Stars <> value Then
                    _task.Stars = value
                    OnTaskChanged(NameOf(TaskStars))
                End If
            End Set
        End Property

        Public Property TaskMarker As TaskMarkierungen
            Get
                ' Falls back to TaskMarkierungen.Keine when no task is loaded.
                Return If(_task?.Marker, TaskMarkierungen.Keine)
            End Get
            Set(value As TaskMarkierungen)
                If _task IsNot Nothing AndAlso _task.Marker <> value Then
                    _task.Marker = value
                    OnTaskChanged(NameOf(TaskMarker))
                End If
            End Set
        End Property

        Public Property TaskStep As Integer
            Get
                Return If(_task?.Step, 0)
            End Get
            Set(value As Integer)
                If _task IsNot Nothing AndAlso _task.Step <> value Then
                    _task.Step = value
                    OnTaskChanged(NameOf(TaskStep))
                End If
            End Set
        End Property

        Public Property TaskPriority As TaskPrioritäten
            Get
                ' Falls back to TaskPrioritäten.Keine when no task is loaded.
                Return If(_task?.Priority, TaskPrioritäten.Keine)
            End Get
            Set(value As TaskPrioritäten)
                If _task IsNot Nothing AndAlso _task.Priority <> value Then
                    _task.Priority = value
                    OnTaskChanged(NameOf(TaskPriority))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Read-only. With no task loaded it falls back to Date.Now, so each read then returns the
        ''' current time.
        ''' </summary>
        Public ReadOnly Property TaskCreatedAt As Date
            Get
                Return If(_task?.CreationDay, Date.Now)
            End Get
        End Property

        Public Property TaskPrivacy As PrivatStatus
            Get
                ' Falls back to PrivatStatus.Öffentlich when no task is loaded.
                Return If(_task?.Privacy, PrivatStatus.Öffentlich)
            End Get
            Set(value As PrivatStatus)
                If _task IsNot Nothing AndAlso _task.Privacy <> value Then
                    _task.Privacy = value
                    OnTaskChanged(NameOf(TaskPrivacy))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Maps to the task's Day field. A Nothing value is passed through, not replaced with a
        ''' default.
        ''' </summary>
        Public Property TaskDeadline As Date?
            Get
                Return _task?.Day
            End Get
            Set(value As Date?)
                If _task IsNot Nothing AndAlso ViewModelBase.IsDifferent(_task.Day, value) Then
                    _task.Day = value
                    OnTaskChanged(NameOf(TaskDeadline))
                    ' TaskHasDeadline is derived from the same field, so it is raised together
                    ' with the deadline.
                    OnPropertyChanged(NameOf(TaskHasDeadline))
                End If
            End Set
        End Property

        ''' <summary>
        ''' These cached display names sit next to the UID wrappers.
        ''' </summary>
        Private _taskEmploymentName As String
        Private _taskTeamName As String
        Private _taskCreatorName As String
        Private _taskContextName As String
        Private _taskParentName As String
        Private _taskProjectName As String
        Private _taskEventName As String
        Private _taskCustomerName As String
        Private _taskObserverName As String
        Private _taskCustomerPartnerName As String
        Private _taskCustomerProjectName As String
        Private _sprintName As String
#End Region

#Region "Actions"
        Private _actionStates As New List(Of Models.Common.NameValuePair(Of TaskActionStatus))
        Private _actionTypes As New List(Of Models.Common.NameValuePair(Of Guid))
        Private _actionRemindTypes As New List(Of Models.Common.NameValuePair(Of TaskActionErinnerungstypen))
        ''' <summary>
        ''' Holds the task's actions. _selectedAction and _isActionSelected track the one picked in
        ''' the list.
        ''' </summary>
        Private _actions As ObjectModel.ObservableCollection(Of TaskActionData)
        Private _selectedAction As TaskActionData
        Private _isActionSelected As Boolean
        Private _actionEmploymentName As String
        Private _selectEmploymentCommand As Employees.Command.ISelectEmploymentCommand

        Private _repeatIntervalTypes As List(Of Models.Common.NameValuePair(Of RepeatIntervallTypen))
        Private _repeat As Lorvator.DataModels.HumanResources.Repeats

        Private _tags As ObjectModel.ObservableCollection(Of TaskTagAssignment)
        Private _tagsCommand As ITagsCommand

        Private _meetingLinks As New ObjectModel.ObservableCollection(Of MeetingLink)
        Private _selectedMeetingLink As MeetingLink
        Private _selectMeetingCommand As ViewModels.MeetingManagement.Commands.ISearchMeetingCommand

        Private _historyEntries As IEnumerable(Of TaskHistoryEntry)

        Private _versionInfoCategories As IEnumerable(Of Models.Common.Category) = New List(Of Models.Common.Category)
        Private _versionInfo As VersionInfo

        Private _rtfTemplates As IEnumerable(Of Models.Common.RtfTemplateFile)
        Private _selectedTemplate As Models.Common.RtfTemplateFile

        Private _editCategoriesCommand As Common.IEditCategoriesCommand
        Private _editRtfCommand As IEditRtfTextCommand

        Private _selectCustomerCommand As ViewModels.CustomerManagement.ISelectCustomerCommand
        Private _selectContactPersonCommand As ViewModels.CustomerManagement.ISelectCustomerContactPersonCommand
        Private _selectCustomerProjectCommand As ViewModels.CustomerManagement.ISelectCustomerProjectCommand
        Private _showCustomerInfoCommand As ViewModels.CustomerManagement.IShowCustomerInfoCommand
        Private _customerQuickSearchOption As CustomerQuickSearchOptions = CustomerQuickSearchOptions.Telefone
        Private _customerQuickSearchText As String
        Private _selectCustomerResultCommand As ViewModels.CustomerManagement.ISelectCustomerResultCommand

        ''' <summary>
        ''' Field initializers run before the constructor body, so the commands exist before the
        ''' injected services are stored. Their delegates are bound to this instance's methods.
        ''' </summary>
        Private _EditStateAsyncCommand As New DelegatedCommand(AddressOf EditState, AddressOf CanEditState)
        Private _editStates As Common.IEditStatesCommand

        Private _selectEditorCommand As Tasks.ISelectEditorCommand

        Private _selectTeamCommand As Organization.Commands.ISelectTeamCommand

        Private _EditContextsCommand As New DelegatedCommand(AddressOf EditContexts, AddressOf CanEditContext)
        Private _editContexts As IEditContextsCommand

        Private _EditTypesAsyncCommand As New DelegatedCommand(AddressOf EditType, AddressOf CanEditType)
        Private _editTypes As Common.IEditTypesCommand

        ''' <summary>
        ''' This is the instance returned by CreateActionCommand and re-evaluated whenever a
        ''' different task is assigned.
        ''' </summary>
        Private _CreateActionCommand As New DelegatedCommand(AddressOf CreateAction, AddressOf CanCreateAction)
        Private _EditActionTypesCommand As New DelegatedCommand(AddressOf EditActionTypes, AddressOf CanEditActionTypes)

        Private _selectProjectCommand As ISelectProjectCommand
        Private _searchEventCommand As ISearchEventCommand
        Private _selectSprintCommand As Tasks.ISelectSprintCommand
        Private _searchableTasks As IEnumerable(Of Guid)

        Private _selectTaskCommand As ISelectTaskCommand

        Private _selectContextCommand As ISelectContextCommand

        Private _loadRtfCommand As ILoadRtfFromFileCommand
        Private _saveRtfCommand As ISaveRtfToFileCommand

        Private _canPrint As Boolean

        ''' <summary>
        ''' Stored in the constructor after it has been invoked once to create _context.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Private _printTaskCommand As Tasks.IPrintTaskCommand
        Private _editPinsCommand As IEditPinsCommand

        ''' <summary>
        ''' A ConcurrentQueue allows task UIDs to be queued and dequeued from several threads
        ''' without a lock.
        ''' </summary>
        Private _tasksToLoad As New Collections.Concurrent.ConcurrentQueue(Of Guid)

        Private _getRtfTemplatesCommand As Common.Commands.IGetRtfTemplatesCommand

        ''' <summary>
        ''' Only the task's own edit flag. The children keep their own flags, and HasUnsavedChanges
        ''' combines all three.
        ''' </summary>
        Private _taskHasUnsavedChanges As Boolean = False
        Private _projectChanged As Boolean = False
        Private _oldRoot As Guid?
        Private _parentChanged As Boolean = False
        Private _isNewTask As Boolean
        ''' <summary>
        ''' Comes straight from the constructor argument, without any checking.
        ''' </summary>
        Private _progId As Integer
        Private _previousState As Guid?
        ''' <summary>
        ''' Set at the end of Dispose. It is checked first there, so Dispose runs only once.
        ''' </summary>
        Private disposedValue As Boolean
#End Region
#End Region
#End Region
    End Class
End Namespace
