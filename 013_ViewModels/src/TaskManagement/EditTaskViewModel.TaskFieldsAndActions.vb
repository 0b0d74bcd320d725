' Exposes the task being edited, and the action currently selected within it, as bindable
' properties that read from and write straight to the model objects held in _task and
' _selectedAction. Every task setter returns early when no task is loaded or the value is
' unchanged. Otherwise it writes the model and calls OnTaskChanged, which marks the task changed
' in the repository, raises PropertyChanged under the setter's own name and sets
' TaskHasUnsavedChanges. Action setters use the same guard but go through OnActionChanged, which
' only notifies and sets the unsaved flag, so SelectedAction must be set before any Action
' property has an effect. Paired values, such as hours and days, a flag and its date, or a work
' start, end and duration, keep each other in step and raise the partner's notification by hand.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Employees
Imports Models.TaskManagement
Imports ViewModels.Employees.Command

Namespace TaskManagement
    Partial Public Class EditTaskViewModel
        Inherits ViewModelBase

#Region "TaskData Properties"
        ''' <summary>
        ''' A deadline counts as present when the task's Day has a value, and the getter returns
        ''' False when no task is loaded. The early return when the flag already matches keeps an
        ''' existing deadline from being overwritten with the current time.
        ''' </summary>
        Public Property TaskHasDeadline As Boolean
            Get
                Return _task?.Day IsNot Nothing
            End Get
            Set(value As Boolean)
                If _task Is Nothing OrElse (_task.Day IsNot Nothing) = value Then Return
                ' The cast to Date? is required: with a bare Nothing, the If operator would type
                ' the result as Date and yield Date.MinValue instead of clearing the value.
                ' Switching on assigns TaskDeadline the current date and time.
                Me.TaskDeadline = If(value, Date.Now, CType(Nothing, Date?))
                Return
            End Set
        End Property

        ''' <summary>
        ''' Setting or clearing the reminder time also raises TaskHasReminder, because that flag is
        ''' derived from this value rather than stored.
        ''' </summary>
        Public Property TaskReminderAt As Date?
            Get
                Return _task?.Reminder
            End Get
            Set(value As Date?)
                If _task Is Nothing OrElse Not IsDifferent(_task.Reminder, value) Then Return
                _task.Reminder = value
                OnTaskChanged()
                OnPropertyChanged("TaskHasReminder")
            End Set
        End Property

        Public Property TaskHasReminder As Boolean
            Get
                Return _task?.Reminder IsNot Nothing
            End Get
            Set(value As Boolean)
                ' Is/IsNot and = share precedence and associate left to right, so this compares
                ' whether a reminder exists with the requested flag. A repeated True therefore
                ' keeps the existing reminder time.
                If _task Is Nothing OrElse (_task.Reminder IsNot Nothing) = value Then Return
                ' Switching on sets the reminder to now through TaskReminderAt, so the task is
                ' marked changed and both reminder properties notify. Switching off clears the
                ' time through the same path.
                Me.TaskReminderAt = If(value, Date.Now, CType(Nothing, Date?))
                ' Turning a reminder on also forces the notification level to Private. Turning it
                ' off leaves the level as it was.
                If value Then Me.TaskNotifyLevel = NotificationLevel.[Private]
                Return
            End Set
        End Property

        ''' <summary>
        ''' Sort position within a sprint, which reads as 0 when no task is loaded.
        ''' </summary>
        Public Property TaskSprintSortId As Integer
            Get
                Return If(_task?.SprintSortId, 0)
            End Get
            Set(value As Integer)
                If _task Is Nothing OrElse _task.SprintSortId = value Then Return
                _task.SprintSortId = value
                OnTaskChanged()
            End Set
        End Property

        ''' <summary>
        ''' Planned effort in hours, kept in step with TaskPlannedDays at 24 hours per day.
        ''' </summary>
        Public Property TaskPlannedDuration As Double
            Get
                Return If(_task?.PlannedDuration, 0R)
            End Get
            Set(value As Double)
                If _task Is Nothing OrElse _task.PlannedDuration = value Then Return
                _task.PlannedDuration = value
                OnTaskChanged()

                ' The days field is written directly instead of through TaskPlannedDays, so the
                ' two setters never call each other and only one OnTaskChanged runs. Example: 36
                ' hours gives 1.5 days, and 10 hours gives 0.41666… days, rounded to 0.42.
                _task.PlannedDurationDays = Math.Round(value / 24, 2)
                ' The partner notification has to be raised by hand because the field was written
                ' directly.
                OnPropertyChanged("TaskPlannedDays")
            End Set
        End Property

        Public Property TaskPlannedDays As Double
            Get
                Return If(_task?.PlannedDurationDays, 0R)
            End Get
            Set(value As Double)
                ' Entering days rounds the hours to two decimals. Example: 1.3 days gives 31.2
                ' hours. The pair is only as exact as two decimals allow, so 10 hours shows as
                ' 0.42 days, and entering 0.42 days then gives 10.08 hours.
                If _task Is Nothing OrElse _task.PlannedDurationDays = value Then Return
                _task.PlannedDurationDays = value
                OnTaskChanged()

                _task.PlannedDuration = Math.Round(value * 24, 2)
                OnPropertyChanged("TaskPlannedDuration")
            End Set
        End Property

        ''' <summary>
        ''' Actual effort in hours, mirrored into TaskRealDays with the same rounding as the planned
        ''' pair.
        ''' </summary>
        Public Property TaskRealDuration As Double
            Get
                Return If(_task?.Duration, 0R)
            End Get
            Set(value As Double)
                If _task Is Nothing OrElse _task.Duration = value Then Return
                _task.Duration = value
                OnTaskChanged()

                ' As with the planned values, the field is written directly so TaskRealDays does
                ' not run its own setter. Example: 12 hours gives 0.5 days.
                _task.DurationDays = Math.Round(value / 24, 2)
                OnPropertyChanged("TaskRealDays")
            End Set
        End Property

        Public Property TaskRealDays As Double
            Get
                Return If(_task?.DurationDays, 0R)
            End Get
            Set(value As Double)
                ' Days to hours, rounded to two decimals. Example: 0.25 days gives 6 hours.
                If _task Is Nothing OrElse _task.DurationDays = value Then Return
                _task.DurationDays = value
                OnTaskChanged()

                _task.Duration = Math.Round(value * 24, 2)
                OnPropertyChanged("TaskRealDuration")
            End Set
        End Property

        ''' <summary>
        ''' Planned costs, actual costs and price read as 0 without a task and only mark the task
        ''' changed when the number actually differs.
        ''' </summary>
        Public Property TaskPlannedCosts As Double
            Get
                Return If(_task?.PlannedCosts, 0R)
            End Get
            Set(value As Double)
                If _task Is Nothing OrElse _task.PlannedCosts = value Then Return
                _task.PlannedCosts = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskRealCosts As Double
            Get
                Return If(_task?.Costs, 0R)
            End Get
            Set(value As Double)
                If _task Is Nothing OrElse _task.Costs = value Then Return
                _task.Costs = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskPrice As Double
            Get
                Return If(_task?.Price, 0R)
            End Get
            Set(value As Double)
                If _task Is Nothing OrElse _task.Price = value Then Return
                _task.Price = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskProjectUID As Guid
            Get
                ' The project, factory and department ids read as Guid.Empty when no task is
                ' loaded.
                Return If(_task Is Nothing, Guid.Empty, _task.ProjectUID)
            End Get
            Set(value As Guid)
                If _task Is Nothing OrElse _task.ProjectUID = value Then Return
                _task.ProjectUID = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskFactoryUID As Guid
            Get
                Return If(_task Is Nothing, Guid.Empty, _task.FactoryUID)
            End Get
            Set(value As Guid)
                If _task Is Nothing OrElse _task.FactoryUID = value Then Return
                _task.FactoryUID = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskDepartmentUID As Guid
            Get
                Return If(_task Is Nothing, Guid.Empty, _task.DepartmentUID)
            End Get
            Set(value As Guid)
                If _task Is Nothing OrElse _task.DepartmentUID = value Then Return
                _task.DepartmentUID = value
                OnTaskChanged()
            End Set
        End Property

        ''' <summary>
        ''' The model keeps the context as a nullable id, while the view sees a plain Guid. A
        ''' missing context reads as Guid.Empty.
        ''' </summary>
        Public Property TaskContextUID As Guid
            Get
                Return If(_task?.ContextUID, Guid.Empty)
            End Get
            Set(value As Guid)
                ' The incoming value passes through GetNullableGuid before the comparison, so the
                ' check runs against the same form that will be stored.
                Dim newValue As Guid? = GetNullableGuid(value)
                If _task Is Nothing OrElse Not IsDifferent(_task.ContextUID, newValue) Then Return
                _task.ContextUID = newValue
                OnTaskChanged()
                ' Runs after the task has been updated, so TaskContextName reflects the new
                ' context.
                SetTaskContextName()
            End Set
        End Property

        Public Property TaskEmploymentUID As Guid?
            Get
                Return _task?.EditorUID
            End Get
            Set(value As Guid?)
                ' The editor id is stored exactly as given. Unlike the team id, Guid.Empty is not
                ' mapped to Nothing here.
                If _task Is Nothing OrElse Not IsDifferent(_task.EditorUID, value) Then Return
                _task.EditorUID = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskTeamUID As Guid?
            Get
                Return _task?.TeamUID
            End Get
            Set(value As Guid?)
                If _task Is Nothing OrElse Not IsDifferent(_task.TeamUID, value) Then Return
                ' The comparison uses the raw value, but Guid.Empty is stored as Nothing, so
                ' choosing an empty entry clears the team.
                _task.TeamUID = If(value = Guid.Empty, CType(Nothing, Guid?), value)
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskParentUID As Guid?
            Get
                Return _task?.ParentUID
            End Get
            Set(value As Guid?)
                If _task Is Nothing OrElse Not IsDifferent(_task.ParentUID, value) Then Return
                ' Here the mapping runs the other way: Nothing is stored as Guid.Empty. After the
                ' parent is cleared, the getter returns Guid.Empty rather than Nothing.
                _task.ParentUID = If(value, Guid.Empty)
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskStateUID As Guid
            Get
                Return If(_task?.StateUID, Guid.Empty)
            End Get
            Set(value As Guid)
                ' State and type ids follow the same GetNullableGuid pattern as the context id,
                ' without any name refresh.
                Dim newValue As Guid? = GetNullableGuid(value)
                If _task Is Nothing OrElse Not IsDifferent(_task.StateUID, newValue) Then Return
                _task.StateUID = newValue
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskTypeUID As Guid
            Get
                Return If(_task?.TypeUID, Guid.Empty)
            End Get
            Set(value As Guid)
                Dim newValue As Guid? = GetNullableGuid(value)
                If _task Is Nothing OrElse Not IsDifferent(_task.TypeUID, newValue) Then Return
                _task.TypeUID = newValue
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskText As String
            Get
                Return _task?.Text
            End Get
            Set(value As [String])
                ' Equals here resolves to the shared Object.Equals, which compares strings by
                ' value. Nothing and an empty string still count as different, so changing one
                ' into the other marks the task changed.
                If _task Is Nothing OrElse Equals(_task.Text, value) Then Return
                _task.Text = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskRTFText As String
            Get
                Return _task?.RTFText
            End Get
            Set(value As [String])
                If _task Is Nothing OrElse Equals(_task.RTFText, value) Then Return
                _task.RTFText = value
                OnTaskChanged()

                'nur zum Update des Buttons
                OnPropertyChanged("CanSaveTextAsTemplate")
            End Set
        End Property

        Public Property TaskHTMLText As String
            Get
                Return _task?.HTMLText
            End Get
            Set(value As [String])
                ' The HTML form of the text is tracked separately from the plain and RTF forms,
                ' and setting one never updates the others.
                If _task Is Nothing OrElse Equals(_task.HTMLText, value) Then Return
                _task.HTMLText = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskTicketId As String
            Get
                Return _task?.TicketId
            End Get
            Set(value As String)
                ' The ticket id is compared and stored as given, with no trimming or mapping of
                ' empty values.
                If _task Is Nothing OrElse Equals(_task.TicketId, value) Then Return
                _task.TicketId = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskEventUID As Guid?
            Get
                Return _task?.EventUID
            End Get
            Set(value As Guid?)
                If _task Is Nothing OrElse Not IsDifferent(_task.EventUID, value) Then Return
                _task.EventUID = value
                OnTaskChanged()
            End Set
        End Property

        ''' <summary>
        ''' Without a task, the notification level reads as Public.
        ''' </summary>
        Public Property TaskNotifyLevel As NotificationLevel
            Get
                Return If(_task Is Nothing, NotificationLevel.[Public], _task.NotificationLevel)
            End Get
            Set(value As NotificationLevel)
                If _task Is Nothing OrElse _task.NotificationLevel = value Then Return
                _task.NotificationLevel = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskObserverUID As Guid?
            Get
                Return _task?.ObserverUID
            End Get
            Set(value As Guid?)
                ' The observer id is nullable on both sides but still passes through
                ' GetNullableGuid before it is compared and stored.
                Dim newValue As Guid? = GetNullableGuid(value)
                If _task Is Nothing OrElse Not IsDifferent(_task.ObserverUID, newValue) Then Return
                _task.ObserverUID = newValue
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskSprintUID As Guid?
            Get
                Return _task?.SprintUID
            End Get
            Set(value As Guid?)
                ' The sprint id is stored as given, so clearing it takes Nothing rather than
                ' Guid.Empty.
                If _task Is Nothing OrElse Not IsDifferent(_task.SprintUID, value) Then Return
                _task.SprintUID = value
                OnTaskChanged()
            End Set
        End Property

        ''' <summary>
        ''' Without a task, the kind reads as Arbeitsstunden.
        ''' </summary>
        Public Property TaskKind As TaskArten
            Get
                Return If(_task?.Kind, TaskArten.Arbeitsstunden)
            End Get
            Set(value As TaskArten)
                If _task Is Nothing OrElse _task.Kind = value Then Return
                _task.Kind = value
                OnTaskChanged()
            End Set
        End Property

        Public Property TaskPlannedEnd As Date?
            Get
                Return _task?.PlannedEnd
            End Get
            Set(value As Date?)
                ' Setting the planned end raises the planned-duration notifications so bindings
                ' re-read them. This setter itself does not recompute TaskPlannedDuration or
                ' TaskPlannedDays.
                If _task Is Nothing OrElse IsDifferent(_task.PlannedEnd, value) = False Then Return
                _task.PlannedEnd = value
                OnTaskChanged()
                OnPropertyChanged("TaskPlannedDuration")
                OnPropertyChanged("TaskPlannedDays")
            End Set
        End Property

        Public Property TaskPlannedStart As Date?
            Get
                Return _task?.PlannedStart
            End Get
            Set(value As Date?)
                ' Same notifications as TaskPlannedEnd, again without recomputing the stored
                ' durations.
                If _task Is Nothing OrElse IsDifferent(_task.PlannedStart, value) = False Then Return
                _task.PlannedStart = value
                OnTaskChanged()
                OnPropertyChanged("TaskPlannedDuration")
                OnPropertyChanged("TaskPlannedDays")
            End Set
        End Property

        Public ReadOnly Property TaskCreationDay As String
            Get
                ' The null-conditional cuts off the whole chain when no task is loaded, giving an
                ' empty string. Otherwise the creation day is formatted as a short date in the
                ' current culture.
                Return If(_task?.CreationDay.ToShortDateString(), [String].Empty)
            End Get
        End Property

        Public ReadOnly Property TaskHasCustomer As Boolean
            Get
                ' Read-only and without its own notification, so bindings see a change in
                ' CustomerId only when this property is notified elsewhere.
                Return _task?.CustomerId IsNot Nothing
            End Get
        End Property


#End Region

#Region "View Only Properties"
        Public Property IsTaskSelected As Boolean
            Get
                Return _isTaskSelected
            End Get
            Private Set(value As Boolean)
                ' Only this class can set the selection flag. Notification fires only on a real
                ' change.
                If _isTaskSelected = value Then Return
                _isTaskSelected = value
                OnPropertyChanged("IsTaskSelected")
            End Set
        End Property

        Public Property TaskAssistentName As String
            Get
                Return _taskAssistentName
            End Get
            Set(value As String)
                ' The display-name properties below hold plain fields, never touch the task and do
                ' not set the unsaved flag. String.Equals treats Nothing and an empty string as
                ' different.
                If [String].Equals(_taskAssistentName, value) Then Return
                _taskAssistentName = value
                OnPropertyChanged("TaskAssistentName")
            End Set
        End Property

        Public Property TaskEmploymentName As String
            Get
                Return _taskEmploymentName
            End Get
            Private Set(value As String)
                If [String].Equals(_taskEmploymentName, value) Then Return
                _taskEmploymentName = value
                OnPropertyChanged("TaskEmploymentName")
            End Set
        End Property

        Public Property TaskTeamName As String
            Get
                Return _taskTeamName
            End Get
            Set(value As String)
                If [String].Equals(_taskTeamName, value) Then Return
                _taskTeamName = value
                OnPropertyChanged("TaskTeamName")
            End Set
        End Property


        Public Property TaskCreatorName As String
            Get
                Return _taskCreatorName
            End Get
            Private Set(value As String)
                If [String].Equals(_taskCreatorName, value) Then Return
                _taskCreatorName = value
                OnPropertyChanged("TaskCreatorName")
            End Set
        End Property

        ''' <summary>
        ''' Read-only, and filled by SetTaskContextName.
        ''' </summary>
        Public ReadOnly Property TaskContextName As String
            Get
                Return _taskContextName
            End Get
        End Property

        Public Property TaskParentName As String
            Get
                Return _taskParentName
            End Get
            Private Set(value As String)
                ' Unlike the other name setters, this one has no equality check and always
                ' notifies. A blank or whitespace name is replaced by "Keine".
                _taskParentName = If([String].IsNullOrWhiteSpace(value), "Keine", value)
                OnPropertyChanged("TaskParentName")
            End Set
        End Property

        Public Property TaskProjectName As String
            Get
                Return _taskProjectName
            End Get
            Set(value As String)
                If [String].Equals(_taskProjectName, value) Then Return
                _taskProjectName = value
                OnPropertyChanged("TaskProjectName")
            End Set
        End Property

        Public Property TaskEventName As String
            Get
                Return _taskEventName
            End Get
            Set(value As String)
                If [String].Equals(_taskEventName, value) Then Return
                _taskEventName = value
                OnPropertyChanged("TaskEventName")
            End Set
        End Property

        Public Property TaskCustomerName As String
            Get
                Return _taskCustomerName
            End Get
            Private Set(value As String)
                If [String].Equals(_taskCustomerName, value) Then Return
                _taskCustomerName = value
                OnPropertyChanged("TaskCustomerName")
            End Set
        End Property

        Public Property TaskObserverName As String
            Get
                Return _taskObserverName
            End Get
            Set(value As String)
                If [String].Equals(_taskObserverName, value) Then Return
                _taskObserverName = value
                OnPropertyChanged("TaskObserverName")
            End Set
        End Property

        Public Property TaskCustomerPartnerName As String
            Get
                Return _taskCustomerPartnerName
            End Get
            Set(value As String)
                If [String].Equals(_taskCustomerPartnerName, value) Then Return
                _taskCustomerPartnerName = value
                OnPropertyChanged("TaskCustomerPartnerName")
            End Set
        End Property

        Public Property TaskCustomerProjectName As String
            Get
                Return _taskCustomerProjectName
            End Get
            Set(value As String)
                If [String].Equals(_taskCustomerProjectName, value) Then Return
                _taskCustomerProjectName = value
                OnPropertyChanged("TaskCustomerProjectName")
            End Set
        End Property

        Public Property SprintName As String
            Get
                Return _sprintName
            End Get
            Set(value As String)
                If [String].Equals(_sprintName, value) Then Return
                _sprintName = value
                OnPropertyChanged("SprintName")
            End Set
        End Property

        ''' <summary>
        ''' With no task loaded or no context id, the name becomes "Keiner". Otherwise it is copied
        ''' from the task's ContextName. The notification is always raised.
        ''' </summary>
        Private Sub SetTaskContextName()
            If (_task?.ContextUID Is Nothing) Then
                _taskContextName = "Keiner"
            Else
                _taskContextName = _task.ContextName
            End If
            OnPropertyChanged("TaskContextName")
        End Sub

        ''' <summary>
        ''' CallerMemberName fills propertyName with the calling setter's name, for example
        ''' "TaskPrice", so each setter notifies for itself. The method passes _task to the
        ''' repository, and every caller has already checked that _task is not Nothing.
        ''' </summary>
        Private Sub OnTaskChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            _repository.Tasks.MarkAsChanged(_task)
            OnPropertyChanged(propertyName)
            Me.TaskHasUnsavedChanges = True
        End Sub

#End Region
#Region "Actions"

        ''' <summary>
        ''' The option lists are compared with Object.Equals, which for List means by reference.
        ''' Adding items to the current list raises no notification, so a new list must be assigned
        ''' to refresh bindings.
        ''' </summary>
        Public Property ActionStates As List(Of NameValuePair(Of TaskActionStatus))
            Get
                Return _actionStates
            End Get
            Set(value As List(Of NameValuePair(Of TaskActionStatus)))
                If Object.Equals(_actionStates, value) Then Return
                _actionStates = value
                OnPropertyChanged("ActionStates")
            End Set
        End Property

        Public Property ActionTypes As List(Of NameValuePair(Of Guid))
            Get
                Return _actionTypes
            End Get
            Set(value As List(Of NameValuePair(Of Guid)))
                If Object.Equals(_actionTypes, value) Then Return
                _actionTypes = value
                OnPropertyChanged("ActionTypes")
            End Set
        End Property

        Public Property ActionRemindTypes As List(Of NameValuePair(Of TaskActionErinnerungstypen))
            Get
                Return _actionRemindTypes
            End Get
            Set(value As List(Of NameValuePair(Of TaskActionErinnerungstypen)))
                If Object.Equals(_actionRemindTypes, value) Then Return
                _actionRemindTypes = value
                OnPropertyChanged("ActionRemindTypes")
            End Set
        End Property

        ''' <summary>
        ''' The collection of actions can be replaced only from inside this class. Changes to its
        ''' contents are reported by the ObservableCollection itself.
        ''' </summary>
        Public Property Actions As ObservableCollection(Of TaskActionData)
            Get
                Return _actions
            End Get
            Private Set(value As ObservableCollection(Of TaskActionData))
                If Object.Equals(_actions, value) Then Return
                _actions = value
                OnPropertyChanged("Actions")
            End Set
        End Property

        Public Property SelectedAction As TaskActionData
            Get
                Return _selectedAction
            End Get
            Set(value As TaskActionData)
                ' Switching the selection changes no data. It raises every Action property so
                ' bindings re-read them from the new action, or from their defaults when the value
                ' is Nothing.
                If Object.Equals(_selectedAction, value) Then Return
                _selectedAction = value
                OnPropertyChanged("SelectedAction")
                OnPropertyChanged("ActionTitle")
                OnPropertyChanged("ActionDay")
                OnPropertyChanged("ActionHasReminder")
                OnPropertyChanged("ActionReminder")
                OnPropertyChanged("ActionRemindType")
                OnPropertyChanged("ActionHasStart")
                OnPropertyChanged("ActionStart")
                OnPropertyChanged("ActionHasEnd")
                OnPropertyChanged("ActionEnd")
                OnPropertyChanged("ActionState")
                OnPropertyChanged("ActionText")
                OnPropertyChanged("ActionType")
                OnPropertyChanged("ActionEmploymentUID")
                ' Takes the name stored on the action. Nothing makes the getter show its
                ' placeholder, and the private setter keeps this from marking anything unsaved.
                Me.ActionEmploymentName = value?.EmployeeName
                Me.IsActionSelected = Not value Is Nothing
            End Set
        End Property

        Public Property ActionTitle As String
            Get
                Return _selectedAction?.Title
            End Get
            Set(value As String)
                If _selectedAction Is Nothing OrElse Equals(_selectedAction.Title, value) Then Return
                _selectedAction.Title = value
                OnActionChanged()
            End Set
        End Property

        Public Property ActionDay As Date?
            Get
                ' Without a selected action or a day, the current date is shown.
                Return If(_selectedAction?.Day, Date.Now.Date)
            End Get
            Set(value As Date?)
                If _selectedAction Is Nothing OrElse IsDifferent(_selectedAction.Day, value) = False Then Return
                _selectedAction.Day = value
                OnActionChanged()
            End Set
        End Property

        Public Property ActionHasReminder As Boolean
            Get
                Return _selectedAction?.ReminderAt IsNot Nothing
            End Get
            Set(value As Boolean)
                ' As in TaskHasReminder, this reads as (ReminderAt IsNot Nothing) = value, so
                ' re-checking the flag keeps the existing reminder time.
                If _selectedAction Is Nothing OrElse _selectedAction.ReminderAt IsNot Nothing = value Then Return

                If value Then
                    _selectedAction.ReminderAt = Date.Now
                Else
                    _selectedAction.ReminderAt = Nothing
                End If
                OnActionChanged()
                ' ActionReminder is notified by hand because ReminderAt was changed directly
                ' rather than through its property.
                OnPropertyChanged("ActionReminder")
            End Set
        End Property

        Public Property ActionReminder As Date?
            Get
                Return _selectedAction?.ReminderAt
            End Get
            Set(value As Date?)
                ' Changing the time also refreshes ActionHasReminder, which is derived from it.
                If _selectedAction Is Nothing OrElse Not IsDifferent(_selectedAction.ReminderAt, value) Then Return
                _selectedAction.ReminderAt = value
                OnActionChanged()
                OnPropertyChanged("ActionHasReminder")
            End Set
        End Property

        Public Property ActionRemindType As TaskActionErinnerungstypen
            Get
                ' Without a selected action, the reminder type reads as Termintermine.
                Return If(_selectedAction?.ReminderType, TaskActionErinnerungstypen.Termintermine)
            End Get
            Set(value As TaskActionErinnerungstypen)
                If _selectedAction Is Nothing OrElse _selectedAction.ReminderType = value Then Return

                _selectedAction.ReminderType = value
                OnActionChanged()
            End Set
        End Property

        Public Property ActionHasStart As Boolean
            Get
                Return _selectedAction?.WorkStart IsNot Nothing
            End Get
            Set(value As Boolean)
                ' Switching on stamps the current time as the work start, and switching off clears
                ' it. Either way, the duration is recomputed.
                If _selectedAction Is Nothing OrElse _selectedAction.WorkStart IsNot Nothing = value Then Return

                If value Then
                    _selectedAction.WorkStart = Date.Now
                Else
                    _selectedAction.WorkStart = Nothing
                End If

                ' Duration is end minus start in hours, or 0 when either end is missing. Example:
                ' start 08:00 and end 12:30 give 4.5. The same formula appears in all four
                ' start/end setters, so a change to the rule has to be made in each.
                _selectedAction.Duration = Convert.ToDouble(If(_selectedAction.WorkStart Is Nothing OrElse _selectedAction.WorkEnd Is Nothing, 0D, CType((_selectedAction.WorkEnd - _selectedAction.WorkStart).Value.TotalHours, Decimal?)))
                OnActionChanged()
                OnPropertyChanged("ActionStart")
            End Set
        End Property

        Public Property ActionStart As Date?
            Get
                Return _selectedAction?.WorkStart
            End Get
            Set(value As Date?)
                If _selectedAction Is Nothing OrElse Not IsDifferent(_selectedAction.WorkStart, value) Then Return

                ' A start can be set or cleared directly. The duration then follows from the new
                ' start and the current end.
                _selectedAction.WorkStart = value

                _selectedAction.Duration = Convert.ToDouble(If(_selectedAction.WorkStart Is Nothing OrElse _selectedAction.WorkEnd Is Nothing, 0D, CType((_selectedAction.WorkEnd - _selectedAction.WorkStart).Value.TotalHours, Decimal?)))
                OnActionChanged()
                OnPropertyChanged("ActionHasStart")
            End Set
        End Property

        Public Property ActionHasEnd As Boolean
            Get
                Return _selectedAction?.WorkEnd IsNot Nothing
            End Get
            Set(value As Boolean)
                ' Switching on stamps the current time as the work end. Together with an existing
                ' start, the duration becomes the elapsed hours up to now.
                If _selectedAction Is Nothing OrElse _selectedAction.WorkEnd IsNot Nothing = value Then Return

                If value Then
                    _selectedAction.WorkEnd = Date.Now
                Else
                    _selectedAction.WorkEnd = Nothing
                End If

                _selectedAction.Duration = Convert.ToDouble(If(_selectedAction.WorkStart Is Nothing OrElse _selectedAction.WorkEnd Is Nothing, 0D, CType((_selectedAction.WorkEnd - _selectedAction.WorkStart).Value.TotalHours, Decimal?)))
                OnActionChanged()
                OnPropertyChanged("ActionEnd")
            End Set
        End Property

        Public Property ActionEnd As Date?
            Get
                Return _selectedAction?.WorkEnd
            End Get
            Set(value As Date?)
                If _selectedAction Is Nothing OrElse Not IsDifferent(_selectedAction.WorkEnd, value) Then Return

                ' Here the change notifications are raised before the duration is recomputed. The
                ' recomputation uses the same formula as the other three setters.
                _selectedAction.WorkEnd = value
                OnActionChanged()
                OnPropertyChanged("ActionHasEnd")

                _selectedAction.Duration = Convert.ToDouble(If(_selectedAction.WorkStart Is Nothing OrElse _selectedAction.WorkEnd Is Nothing, 0D, CType((_selectedAction.WorkEnd - _selectedAction.WorkStart).Value.TotalHours, Decimal?)))
            End Set
        End Property

        Public Property ActionState As TaskActionStatus
            Get
                ' Without a selected action, the state reads as Task.
                Return If(_selectedAction?.State, TaskActionStatus.Task)
            End Get
            Set(value As TaskActionStatus)
                If _selectedAction Is Nothing OrElse _selectedAction.State = value Then Return

                _selectedAction.State = value
                OnActionChanged()
            End Set
        End Property

        Public Property ActionText As String
            Get
                Return _selectedAction?.Text
            End Get
            Set(value As String)
                ' Action text follows the same Object.Equals comparison as the task text, so
                ' Nothing and an empty string differ.
                If _selectedAction Is Nothing OrElse Equals(_selectedAction.Text, value) Then Return
                _selectedAction.Text = value
                OnActionChanged()
            End Set
        End Property

        Public Property ActionType As Guid
            Get
                ' Guid.Empty and a missing type id map onto each other in both directions, so the
                ' getter and setter round-trip through the empty id.
                Return If(_selectedAction?.TypeUID, Guid.Empty)
            End Get
            Set(value As Guid)
                If _selectedAction Is Nothing OrElse Not IsDifferent(_selectedAction.TypeUID, value) Then Return

                _selectedAction.TypeUID = If(value = Guid.Empty, CType(Nothing, Guid?), value)
                OnActionChanged()
            End Set
        End Property

        Public Property ActionEmploymentUID As Guid
            Get
                Return If(_selectedAction?.EditorUID, Guid.Empty)
            End Get
            Private Set(value As Guid)
                ' The setter is private, and SelectActionEmployment is its only caller here. It
                ' marks the action changed like any other edit.
                If _selectedAction Is Nothing OrElse _selectedAction.EditorUID = value Then Return
                _selectedAction.EditorUID = value
                OnActionChanged()
            End Set
        End Property

        Public Property IsActionSelected As Boolean
            Get
                Return _isActionSelected
            End Get
            Private Set(value As Boolean)
                ' Kept in step by SelectedAction, so views can enable action editing only while an
                ' action is selected.
                If _isActionSelected = value Then Return
                _isActionSelected = value
                OnPropertyChanged("IsActionSelected")
            End Set
        End Property

        Public Property ActionEmploymentName As String
            Get

                ' A blank name is shown as "Nicht zugewiesen". The setter still compares against
                ' the raw field, so the placeholder is never stored.
                Return If(Not [String].IsNullOrWhiteSpace(_actionEmploymentName), _actionEmploymentName, "Nicht zugewiesen")
            End Get
            Private Set(value As String)
                If [String].Equals(_actionEmploymentName, value) Then Return
                _actionEmploymentName = value
                OnPropertyChanged("ActionEmploymentName")
            End Set
        End Property

        ''' <summary>
        ''' Does nothing when no employment command is available. Otherwise it asks the command for
        ''' an employment and applies it to the selected action.
        ''' </summary>
        Public Sub SelectActionEmployment()
            If _selectEmploymentCommand Is Nothing Then
                Return
            End If
            Dim editor As Models.Employees.Employment = _selectEmploymentCommand.GetEmployment(New Guid() {}, True, Nothing, Nothing)

            ' When no employment comes back, the action keeps its current editor and name.
            If Not editor Is Nothing Then
                ' The id goes through the private setter, so the change is flagged as unsaved.
                ' That setter returns early when no action is selected.
                Me.ActionEmploymentUID = editor.EmploymentUID
                Me.ActionEmploymentName = editor.EmployeeName
                If _selectedAction IsNot Nothing Then
                    ' The name is also written onto the action itself, because SelectedAction
                    ' reads EmployeeName from the action when it is selected again.
                    _selectedAction.EmployeeName = _actionEmploymentName
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unlike OnTaskChanged, this does not mark anything in the repository. It only notifies
        ''' under the caller's property name and sets the unsaved flag.
        ''' </summary>
        Private Sub OnActionChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            OnPropertyChanged(propertyName)
            Me.TaskHasUnsavedChanges = True
        End Sub

#End Region

#Region "View Properties"
        ''' <summary>
        ''' The choices for repeat intervals, replaced as a whole like the other option lists and
        ''' compared by reference.
        ''' </summary>
        Public Property RepeatIntervalTypes As List(Of NameValuePair(Of RepeatIntervallTypen))
            Get
                Return _repeatIntervalTypes
            End Get
            Set(value As List(Of NameValuePair(Of RepeatIntervallTypen)))
                If Object.Equals(_repeatIntervalTypes, value) Then Return
                _repeatIntervalTypes = value
                OnPropertyChanged("RepeatIntervalTypes")
            End Set
        End Property

#End Region
    End Class
End Namespace
