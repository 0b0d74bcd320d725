' Moves one event's plans from a chosen set of source states to a single target state, limited to
' selected days and to selected business/department pairs, and can push a message to the affected
' employments. InitializeAsync must run first: on a worker thread it loads the event and builds
' department filters from the event's plans, which enables CanSetStates and seeds the interval
' dates. Days come in beforehand through SetSelectedDays; with none selected, no plan changes.
' SetStatesAsync copies the selections on the calling thread, then on a worker task updates plans,
' records each change in SetStates, sends notifications and, only if the constructor asked for it,
' saves through the unit of work. Failures go to the services' exception handler, and
' SetStatesAsync then returns False.
Imports ViewModels.ExtensionMethods
Imports HumanResourcesEnums
Imports ViewModels.EventManagement
Imports Models.Common
Imports Models.Events
Imports Models.Plans
Imports ViewModels.Services.Translations
Imports Models
Imports System.Threading.Tasks
Imports ViewModels.Services
Imports ViewModels.PushNotifications
Imports Models.PushNotifications

Namespace Plans
    ''' <summary>
    ''' Inherits OnPropertyChanged and the BusyOperations counter from ViewModelBase, both used
    ''' below.
    ''' </summary>
    Public Class PublishEventPlansViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' read only dictionary mapping plan guids to their new state (or to the same state if the plan was not changed)
        ''' </summary>
        Public ReadOnly Property SetStates As Dictionary(Of Guid, PlanStatus)
            Get
                ' Returns the live dictionary, not a copy. Entries build up over every
                ' SetStatesAsync run on this instance and are never cleared here, so a plan
                ' changed twice keeps only its latest target state.
                Return _setStates
            End Get
        End Property

        ''' <summary>
        ''' Without commands there is no push service, so CreateStateMessages never sends anything.
        ''' The event id is only stored here; the event itself is loaded by InitializeAsync.
        ''' </summary>
        Public Sub New(repository As ISetPlanStatesUnitOfWork, services As IServicesFactory, eventId As Guid, saveToDatabase As Boolean, Optional commands As IEventModuleCommandsFactory = Nothing)
            If repository Is Nothing Then Throw New ArgumentNullException("repository")
            If services Is Nothing Then Throw New ArgumentNullException("services")
            _repository = repository
            _services = services
            _commands = commands
            _pushNotificationService = commands?.GetPushNotificationCommand()
            _eventId = eventId
            _saveToDatabase = saveToDatabase

            Dim nameService = services.GetEnumNamesService()
            ' Builds one entry per PlanStatus value, named by the enum names service; if that
            ' service is Nothing, every name is Nothing.
            _ToStates = NameValuePair(Of PlanStatus).CreateList(Function(s As PlanStatus) nameService?.GetName(s), Function(x) CInt(x.Value))
            ' Mirrors ToStates with every entry selected, so by default a plan in any state
            ' qualifies as a source.
            _FromStates = _ToStates.Select(Function(x) New FilterData(Of PlanStatus)(x.Name, x.Value, True)).ToList()
            ' First throws InvalidOperationException if the list has no Available entry.
            StateToSet = _ToStates.First(Function(x) x.Value = PlanStatus.Available)
        End Sub

        Private _repository As ISetPlanStatesUnitOfWork
        Private _services As IServicesFactory
        Private _commands As IEventModuleCommandsFactory
        Private _setStates As New Dictionary(Of Guid, PlanStatus)
        Private _FromStates As IList(Of FilterData(Of PlanStatus))
        Private _ToStates As IList(Of NameValuePair(Of PlanStatus))

        Public ReadOnly Property FromStates As IList(Of FilterData(Of PlanStatus))
            Get
                Return _FromStates
            End Get
        End Property

        Public ReadOnly Property ToStates As IList(Of NameValuePair(Of PlanStatus))
            Get
                Return _ToStates
            End Get
        End Property

        Private _stateToSet As NameValuePair(Of PlanStatus)
        Public Property StateToSet As NameValuePair(Of PlanStatus)
            Get
                Return _stateToSet
            End Get
            Set(value As NameValuePair(Of PlanStatus))
                If Not Object.Equals(_stateToSet, value) Then
                    _stateToSet = value
                    ' CanSetStates depends on this value, so bound commands are told to
                    ' re-evaluate.
                    OnPropertyChanged(NameOf(CanSetStates))
                    OnPropertyChanged(NameOf(StateToSet))
                End If
            End Set
        End Property

        Private _departments As IEnumerable(Of BusinessDepartmentFilter)

        Public Property Departments As IEnumerable(Of BusinessDepartmentFilter)
            Get
                Return _departments
            End Get
            Set(value As IEnumerable(Of BusinessDepartmentFilter))
                If Not Object.Equals(_departments, value) Then
                    _departments = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _eventId As Guid

        Private _event As [Event]
        ''' <summary>
        ''' Private because only InitializeAsync sets it. Setting Nothing leaves the interval dates
        ''' unchanged.
        ''' </summary>
        Private Property [Event] As [Event]
            Get
                Return _event
            End Get
            Set(value As [Event])
                If Not Object.Equals(_event, value) Then
                    _event = value
                    OnPropertyChanged(NameOf(EventName))
                    OnPropertyChanged(NameOf(CanSetStates))
                    If value IsNot Nothing Then
                        ' The preparation window wins when present; for example, with no
                        ' PreparationStart the interval starts at EventStart.
                        IntervalStart = If(value.PreparationStart, value.EventStart)
                        IntervalEnd = If(value.PreparationEnd, value.EventEnd)
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property EventName As String
            Get
                Return _event?.Name
            End Get
        End Property

        ''' <summary>
        ''' Both bounds stay at today until the Event setter replaces them.
        ''' </summary>
        Private _intervalStart As Date = Date.Today
        Public Property IntervalStart As Date
            Get
                Return _intervalStart
            End Get
            Set(value As Date)
                If Not Object.Equals(_intervalStart, value) Then
                    _intervalStart = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _intervalEnd As Date = Date.Today
        Public Property IntervalEnd As Date
            Get
                Return _intervalEnd
            End Get
            Set(value As Date)
                If Not Object.Equals(_intervalEnd, value) Then
                    _intervalEnd = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _selectedDays As New HashSet(Of Date)
        Public Sub SetSelectedDays(days As IEnumerable(Of Date))
            ' Replaces rather than merges, and Nothing simply clears the set. HashSet(Of Date)
            ' compares full date and time, so a value with a time part matches only a plan day
            ' with that same time.
            _selectedDays.Clear()
            If days IsNot Nothing Then
                For Each day As Date In days
                    _selectedDays.Add(day)
                Next
            End If
        End Sub

        Private _messageText As String
        Public Property MessageText As String
            Get
                Return _messageText
            End Get
            Set(value As String)
                ' String.Equals is ordinal here, so Nothing and an empty string count as different
                ' and still raise the notification.
                If Not String.Equals(_messageText, value) Then
                    _messageText = value
                    OnPropertyChanged("MessageText")
                End If
            End Set
        End Property

        Private _messageTitle As String
        Public Property MessageTitle As String
            Get
                Return _messageTitle
            End Get
            Set(value As String)
                If Not String.Equals(_messageTitle, value) Then
                    _messageTitle = value
                    OnPropertyChanged("MessageTitle")
                End If
            End Set
        End Property

        Private _isSettingStates As Boolean = False
        ''' <summary>
        ''' While True, CanSetStates is False, so a second SetStatesAsync started before the first
        ''' finishes returns False without doing anything.
        ''' </summary>
        Private Property IsSettingStates As Boolean
            Get
                Return _isSettingStates
            End Get
            Set(value As Boolean)
                If _isSettingStates <> value Then
                    _isSettingStates = value
                    OnPropertyChanged(NameOf(CanSetStates))
                    OnPropertyChanged(NameOf(IsSettingStates))
                End If
            End Set
        End Property

        Public ReadOnly Property CanSetStates As Boolean
            Get
                ' False until InitializeAsync has loaded the event, whenever no target state is
                ' chosen, and during a running update.
                Return _event IsNot Nothing AndAlso _stateToSet IsNot Nothing AndAlso Not _isSettingStates
            End Get
        End Property

        Private _sendPushMessages As Boolean
        Public Property SendPushMessages As Boolean
            Get
                Return _sendPushMessages
            End Get
            Set(value As Boolean)
                If _sendPushMessages <> value Then
                    _sendPushMessages = value
                    OnPropertyChanged(NameOf(SendPushMessages))
                End If
            End Set
        End Property

        Private _saveToDatabase As Boolean
        Private _pushNotificationService As IPushNotificationCommand

        ''' <summary>
        ''' Runs on the worker task. Plans are changed in memory first, then notifications are sent,
        ''' then changes are saved. GetAwaiter().GetResult() blocks this worker thread and rethrows
        ''' the original exception rather than an AggregateException, so the Catch in SetStatesAsync
        ''' receives it directly.
        ''' </summary>
        Private Sub SetPlanStates(eventId As Guid, fromStates As HashSet(Of PlanStatus), toState As PlanStatus, departments As IEnumerable(Of BusinessDepartment), messageTitle As String, messageText As String)

            Dim employments = SetPlanStates(eventId, fromStates, toState, departments)

            ' Create messages
            CreateStateMessages(employments, messageTitle, messageText).GetAwaiter().GetResult()

            ' Saving waits for the notifications. A failed send goes to the caller's handler, and
            ' nothing is saved.
            If _saveToDatabase Then
                _repository.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' A plan changes only when all three tests pass: its day is selected, its state is a
        ''' selected source, and its business/department pair is selected. For example, with
        ''' Available as both a source and the target, an already Available plan is set again and
        ''' recorded. The day set is copied, so a later SetSelectedDays call cannot alter it during
        ''' the loop.
        ''' </summary>
        Private Function SetPlanStates(eventId As Guid, fromStates As HashSet(Of PlanStatus), toState As PlanStatus, departments As IEnumerable(Of BusinessDepartment)) As IEnumerable(Of Guid)

            Dim eventPlans = _repository.Plans.GetEventPlans(eventId)
            Dim settingDates As New HashSet(Of Date)(_selectedDays)

            Dim employmentIds As New HashSet(Of Guid)

            For Each plan In eventPlans
                If settingDates.Contains(plan.Day) AndAlso fromStates.Contains(plan.State) AndAlso departments.Any(Function(x) x.BusinessId = plan.BusinessId AndAlso x.DepartmentId = plan.DepartmentId) Then
                    plan.State = toState
                    _repository.Plans.MarkAsChanged(plan)
                    If _setStates.ContainsKey(plan.PlanId) Then
                        _setStates(plan.PlanId) = toState
                    Else
                        _setStates.Add(plan.PlanId, toState)
                    End If
                    ' Plans without an employment are still changed but get no notification. The
                    ' HashSet ensures an employment with several changed plans is notified once.
                    If plan.EmploymentId <> Guid.Empty Then
                        employmentIds.Add(plan.EmploymentId)
                    End If
                End If
            Next
            Return employmentIds
        End Function

        ''' <summary>
        ''' Returns True only after the worker finishes without an exception. If a failure comes
        ''' after plans were changed, SetStates and the in-memory plans keep the new states even
        ''' though nothing was saved.
        ''' </summary>
        Public Async Function SetStatesAsync() As Task(Of Boolean)
            If CanSetStates Then
                IsSettingStates = True
                Try
                    ' Incremented inside the Try so the Finally always balances it, even on
                    ' failure.
                    BusyOperations += 1
                    ' Copy required information from MainThread to Workerthread
                    ' IQueryables can not be passed to other threads
                    Dim fromStates = New HashSet(Of PlanStatus)(From state In Me.FromStates Where state.IsSelected Select state.Value)
                    Dim toState = _stateToSet.Value
                    Dim eventId = _event.EventUID
                    ' The selected filters are copied into plain structures before leaving the
                    ' calling thread.
                    Dim departments As List(Of BusinessDepartment) = (From department In _departments Where department.IsSelected Select New BusinessDepartment With {.BusinessId = department.BusinessId, .DepartmentId = department.DepartmentId}).ToList()
                    Dim title = _messageTitle
                    Dim text = _messageText

                    ' Worker task
                    Await Task.Run(Sub() SetPlanStates(eventId, fromStates, toState, departments, title, text))
                    Return True
                Catch ex As Exception
                    ' Every step is null-conditional; with no exception handler the exception is
                    ' swallowed and only the False result reports the failure.
                    _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSettingState, ex, "SetStatesAsync")
                    Return False
                Finally
                    BusyOperations -= 1
                    IsSettingStates = False
                End Try
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Sends only if the title or text has non-blank content, SendPushMessages is on and a push
        ''' service exists. Each employment gets one notification with the same title and text. With
        ''' no affected employments, an empty list is still passed to SendNotificationsAsync.
        ''' </summary>
        Private Async Function CreateStateMessages(employmentIds As IEnumerable(Of Guid), messageTitle As String, messageText As String) As Task

            ' Send Push notifications only if necessary.

            If (Not String.IsNullOrWhiteSpace(messageText) OrElse Not String.IsNullOrWhiteSpace(messageTitle)) AndAlso _sendPushMessages AndAlso _pushNotificationService IsNot Nothing Then

                Dim senderEmploymentId = _services.GetEnvironmentProvider()?.GetUserEmploymentId()
                Dim senderUserId = _services.GetEnvironmentProvider()?.GetUserId()

                Dim pushMessages As New List(Of PushNotification)
                For Each employmentId In employmentIds
                    Dim push As New PushNotification With {.EmploymentId = employmentId, .Titel = messageTitle, .Text = messageText}
                    pushMessages.Add(push)
                Next

                Await _pushNotificationService?.SendNotificationsAsync(pushMessages)
            End If
        End Function

        ''' <summary>
        ''' After the Await, Event and Departments are set back on the calling context, raising
        ''' their change notifications there. On failure Event stays Nothing, so CanSetStates stays
        ''' False.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            Try
                BusyOperations += 1
                Dim info = Await Task.Run(Function() GetEventInfo())
                [Event] = info.Item1
                Departments = info.Item2
            Catch ex As Exception
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingEvent, ex, "InitializeAsync")
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Builds one filter per distinct business/department pair, taking names, colors and sort
        ''' ids from the first plan seen for that pair, and starts every filter selected. For
        ''' example, plans for (B1,D1), (B1,D2) and (B1,D1) yield two filters. Uniqueness is found
        ''' by a linear search of keySet, and the result is sorted by business sort id, then
        ''' department sort id.
        ''' </summary>
        Private Function GetEventInfo() As Tuple(Of [Event], IEnumerable(Of BusinessDepartmentFilter))
            Dim ev = _repository.Events.GetEvent(_eventId)
            Dim eventPlans = _repository.Plans.GetEventPlans(_eventId)

            Dim Departments As New List(Of BusinessDepartmentFilter)
            Dim keySet As New List(Of BusinessDepartment)

            For Each plan In eventPlans
                If Not keySet.Any(Function(x) x.BusinessId = plan.BusinessId AndAlso x.DepartmentId = plan.DepartmentId) Then
                    Dim department As New BusinessDepartmentFilter() With {.BusinessColor = plan.BusinessColor, .BusinessId = plan.BusinessId, .BusinessName = plan.BusinessName, .BusinessSortId = plan.BusinessSortId, .DepartmentColor = plan.DepartmentColor, .DepartmentId = plan.DepartmentId, .DepartmentName = plan.DepartmentName, .DepatmentSortId = plan.DepartmentSortId, .IsSelected = True}
                    Departments.Add(department)
                    keySet.Add(New BusinessDepartment With {.BusinessId = plan.BusinessId, .DepartmentId = plan.DepartmentId})
                End If
            Next
            Departments = Departments.OrderBy(Function(x) x.BusinessSortId).ThenBy(Function(x) x.DepatmentSortId).ToList()

            Return New Tuple(Of [Event], IEnumerable(Of BusinessDepartmentFilter))(ev, Departments)
        End Function

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")>
        Public Class BusinessDepartmentFilter
            Public Property BusinessId As Guid
            Public Property BusinessColor As Integer
            Public Property BusinessName As String
            Public Property BusinessSortId As Integer

            Public Property DepartmentId As Guid
            Public Property DepartmentColor As Integer
            Public Property DepartmentName As String
            Public Property DepatmentSortId As Integer
            Public Property IsSelected As Boolean
        End Class

        ''' <summary>
        ''' The pair is matched field by field in the Any calls above, never as a whole value.
        ''' </summary>
        Private Structure BusinessDepartment

            Public BusinessId As Guid
            Public DepartmentId As Guid

        End Structure

    End Class

End Namespace
