' Lets the user pick a source event, browse its plans day by day, and build copies of the chosen
' plans for the current event. InitializeAsync reads the current event's category and group, and
' LoadEventsAsync fills Events using that filter, the date interval and the template mode. Setting
' SelectedEvent starts a background plan load that fills _allPlans and Days, and SelectedDay
' narrows these into the Plans collection. GetNewPlans then copies the selected entries of Plans
' onto either the checked TargetDays or the single TargetDay. Each background load raises
' BusyOperations while it runs and sends its errors to the exception handler.
Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models
Imports Models.Cashbook
Imports Models.Common
Imports Models.Events
Imports Models.Plans

Namespace EventManagement
	Partial Public Class CopyPlansFromEventViewModel
		Inherits ViewModelBase

		''' <summary>
		''' Templates makes GetEvents pass True as its last repository argument; All passes False.
		''' </summary>
		Public Enum EventFilterModes
			Templates = 0
			All = 1
		End Enum


		#Region "fields"

		Private _repository As IEventsUnitOfWork
		Private _services As Services.IServicesFactory
		Private _commands As IEventModuleCommandsFactory

		Private _category As Category
		Private _group As [Group]
		Private _IntervalFilter As TimeRangeFilter
		Private _filterMode As EventFilterModes = EventFilterModes.Templates

		''' <summary>
		''' Both name lists are built once in the constructor and never replaced.
		''' </summary>
		Private _UnmannedPlanStates As IList(Of NameValuePair(Of PlanFreierEinsatzStatus))
		Private _States As IList(Of NameValuePair(Of PlanStatus))

		Private _selectedUnmannedState As PlanFreierEinsatzStatus = PlanFreierEinsatzStatus.KeinFreierEinsatz
		Private _selectedState As PlanStatus = PlanStatus.InPlanung

		Private _events As IList(Of ListEvent)
		Private _selectedEvent As ListEvent

		''' <summary>
		''' Starts as an empty array rather than Nothing, so HasDays is False until an event's plans
		''' have loaded.
		''' </summary>
		Private _days As IList(Of NameValuePair(Of Date)) = New NameValuePair(Of Date)() {}
		''' <summary>
		''' SetDayPlans keeps only plans whose Day equals this value exactly. The value is not reset
		''' when a new event loads, so a previously chosen day carries over to the next event.
		''' </summary>
		Private _selectedDay As Date = Date.MinValue

		''' <summary>
		''' Holds every plan of the selected event. _plans is the day subset of it and is cleared
		''' and refilled in place, so bound views keep the same collection instance.
		''' </summary>
		Private _allPlans As IList(Of CopyablePlan)
		Private _plans As ObservableCollection(Of CopyablePlan) = New ObservableCollection(Of CopyablePlan)()

		''' <summary>
		''' The event the copies are made for. It may be Nothing, which leaves TargetDays empty and
		''' gives the new plans a Nothing EventId.
		''' </summary>
		Private _currentEvent As [Event]
		''' <summary>
		''' Together with _isLoadingPlans, this queue folds rapid SelectedEvent changes into one
		''' reload of the latest selection.
		''' </summary>
		Private _queuedEvents As List(Of ListEvent) = New List(Of ListEvent)()
		Private _isLoadingPlans As Boolean

		Private _targetDay As Date = DateTime.Today
		Private _targetDays As ReadOnlyCollection(Of Selectable(Of Date)) = New ReadOnlyCollection(Of Selectable(Of Date))(New Selectable(Of Date)(){})
		Private _isSingleTargetDay As Boolean = True

		#End Region 'fields


		#Region "constructor"

		Public Sub New(repository As IEventsUnitOfWork, services As Services.IServicesFactory, commands As IEventModuleCommandsFactory, currentEvent As [Event])
			If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
			If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
			If commands Is Nothing Then Throw New ArgumentNullException(NameOf(commands))

			_repository = repository
			_services = services
			_commands = commands

			_currentEvent = currentEvent

			' The window runs from the first day of the month six months back to the last day of
			' the current month. For example, in March it covers 1 September of the previous year
			' through 31 March.
			_IntervalFilter = New TimeRangeFilter(
				New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-6),
				New Date(Date.Now.Year, Date.Now.Month, Date.DaysInMonth(Date.Now.Year, Date.Now.Month)),
				services.GetLocalizationService())

			With services.GetEnumNamesService()
				' The names come from the enum names service. If GetEnumNamesService returns
				' Nothing, the ?. calls yield Nothing names instead of throwing.
				_UnmannedPlanStates = NameValuePair(Of PlanFreierEinsatzStatus).CreateList(Function(x) ?.GetName(x), Function(x) CInt(x.Value))
				_States = NameValuePair(Of PlanStatus).CreateList(Function(x) ?.GetName(x), Function(x) CInt(x.Value))
			End With

			' Target days depend only on the event passed in, so they are built once here.
			SetEventDays(currentEvent)
		End Sub

		Private Sub SetEventDays(currentEvent As [Event])
			If currentEvent Is Nothing Then Return

			' The preparation period is used when it is set, otherwise the event period. .Date
			' drops the time so the loop below steps whole days.
			Dim firstDay = (If(currentEvent.PreparationStart, currentEvent.EventStart)).Date
			Dim lastDay = (If(currentEvent.PreparationEnd, currentEvent.EventEnd)).Date

			' An inverted range leaves _targetDays as the empty collection from the field
			' initializer.
			If firstDay > lastDay Then Return

			' The capacity is the inclusive day count. A range from the 10th to the 12th gives 2 +
			' 1 = 3 entries.
			Dim targetDays As New List(Of Selectable(Of Date))((lastDay - firstDay).Days + 1)
			Dim day As Date = firstDay

			While day <= lastDay
				targetDays.Add(New Selectable(Of Date)() With {
					.SelectableObject = day})

				day = day.AddDays(1.0R)
			End While

			' Every entry reports its selection changes to TargetDay_SelectionChanged, which keeps
			' the checked-day count and IsSingleTargetDay current.
			Selectable(Of Date).AddChangedListeners(targetDays, AddressOf TargetDay_SelectionChanged)
			_targetDays = New ReadOnlyCollection(Of Selectable(Of Date))(targetDays)
		End Sub

		#End Region 'constructor


		#Region "public interface"

		Public ReadOnly Property CategoryName As String
			Get
				If _category IsNot Nothing Then Return _category.Name

				' With no category chosen, the localized "all categories" text is shown. It is
				' Nothing if the localization service is missing.
				Return _services.GetLocalizationService()?.AllCategories
			End Get
		End Property

		Public ReadOnly Property GroupName As String
			Get
				If _group IsNot Nothing Then Return _group.Name

				Return _services.GetLocalizationService()?.AllGroups
			End Get
		End Property

		Public ReadOnly Property IntervalFilter As TimeRangeFilter
			Get
				Return _IntervalFilter
			End Get
		End Property

		Public Property FilterMode As EventFilterModes
			Get
				Return _filterMode
			End Get
			Set(value As EventFilterModes)
				If _filterMode = value Then Return

				_filterMode = value
				OnPropertyChanged(NameOf(FilterMode))
				' The reload runs through an async Sub, so the setter returns before the events
				' arrive.
				TryLoadEventsAsync()
			End Set
		End Property


		Public ReadOnly Property UnmannedPlanStates As IList(Of NameValuePair(Of PlanFreierEinsatzStatus))
			Get
				Return _UnmannedPlanStates
			End Get
		End Property

		Public ReadOnly Property States As IList(Of NameValuePair(Of PlanStatus))
			Get
				Return _States
			End Get
		End Property


		Public Property SelectedUnmannedPlanState As PlanFreierEinsatzStatus
			Get
				Return _selectedUnmannedState
			End Get
			Set(value As PlanFreierEinsatzStatus)
				If _selectedUnmannedState = value Then Return

				_selectedUnmannedState = value
				OnPropertyChanged(NameOf(SelectedUnmannedPlanState))
			End Set
		End Property

		Public Property SelectedState As PlanStatus
			Get
				Return _selectedState
			End Get
			Set(value As PlanStatus)
				If _selectedState = value Then Return

				_selectedState = value
				OnPropertyChanged(NameOf(SelectedState))
			End Set
		End Property


		Public Property Events As IList(Of ListEvent)
			Get
				Return _events
			End Get
			Set(value As IList(Of ListEvent))
				' Equals compares list references here, so assigning a different list with the
				' same contents still raises the notification.
				If Equals(_events, value) Then Return

				_events = value
				OnPropertyChanged(NameOf(Events))
			End Set
		End Property

		Public Property SelectedEvent As ListEvent
			Get
				Return _selectedEvent
			End Get
			Set(value As ListEvent)
				If Equals(_selectedEvent, value) Then Return

				_selectedEvent = value
				OnPropertyChanged(NameOf(SelectedEvent))
				' Not awaited. LoadPlansAsync queues the request and returns at once if a load is
				' already running.
				LoadPlansAsync()
			End Set
		End Property


		Public Property Days As IList(Of NameValuePair(Of Date))
			Get
				Return _days
			End Get
			Set(value As IList(Of NameValuePair(Of Date)))
				If Equals(_days, value) Then Return

				_days = value
				OnPropertyChanged(NameOf(Days))
				' HasDays is derived from _days, so it must be notified together with Days.
				OnPropertyChanged(NameOf(HasDays))
			End Set
		End Property

		Public Property SelectedDay As Date
			Get
				Return _selectedDay
			End Get
			Set(value As Date)
				If _selectedDay = value Then Return

				_selectedDay = value
				OnPropertyChanged(NameOf(SelectedDay))
				' Changing the day rebuilds Plans from the already loaded _allPlans without
				' touching the repository.
				SetDayPlans()
			End Set
		End Property

		Public ReadOnly Property HasDays As Boolean
			Get
				Return _days IsNot Nothing AndAlso _days.Count > 0
			End Get
		End Property

		''' <summary>
		''' Keeps the order GetPlans produced (by From, then Until). Leaves Plans empty when no
		''' plans are loaded or none fall on the selected day.
		''' </summary>
		Private Sub SetDayPlans()
			_plans.Clear()

			If _allPlans Is Nothing OrElse _allPlans.Count = 0 Then Return

			For Each plan In _allPlans
				If plan.Plan.Day = _selectedDay Then
					_plans.Add(plan)
				End If
			Next
		End Sub


		Public ReadOnly Property Plans As ObservableCollection(Of CopyablePlan)
			Get
				Return _plans
			End Get
		End Property


		''' <summary>
		''' These bulk helpers act only on the plans visible for the selected day, not on all of
		''' _allPlans.
		''' </summary>
		Public Sub SelectAllEmployments()
			If _plans Is Nothing OrElse _plans.Count = 0 Then Return

			For Each plan In _plans
				plan.UseEmployment = True
			Next
		End Sub

		Public Sub SelectAllPlans()
			If _plans Is Nothing OrElse _plans.Count = 0 Then Return

			For Each plan In _plans
				plan.IsSelected = True
			Next
		End Sub


		Public Sub UnselectAllEmployments()
			If _plans Is Nothing OrElse _plans.Count = 0 Then Return

			For Each plan In _plans
				plan.UseEmployment = False
			Next
		End Sub

		Public Sub UnselectAllPlans()
			If _plans Is Nothing OrElse _plans.Count = 0 Then Return

			For Each plan In _plans
				plan.IsSelected = False
			Next
		End Sub


		''' <summary>
		''' Each IsSelected change notifies TargetDay_SelectionChanged, so the checked-day count
		''' follows these bulk changes as well.
		''' </summary>
		Public Sub SelectAllTargetDays()
			If _targetDays Is Nothing OrElse _targetDays.Count = 0 Then Return

			For Each target In _targetDays
				target.IsSelected = True
			Next
		End Sub

		Public Sub UnselectAllTargetDays()
			If _targetDays Is Nothing OrElse _targetDays.Count = 0 Then Return

			For Each target In _targetDays
				target.IsSelected = False
			Next
		End Sub

		#End Region 'public interface


		#Region "private helper"

		''' <summary>
		''' Runs inside Task.Run from InitializeAsync. An identifier without a value gives Nothing
		''' for that part of the pair.
		''' </summary>
		Private Function GetCategoryAndGroup() As Tuple(Of Category, [Group])
			If _currentEvent Is Nothing Then Return New Tuple(Of Category, [Group])(Nothing, Nothing)

			Dim category As Category = Nothing
			If _currentEvent.CategoryUID.HasValue Then
				category = _repository.Categories.GetCategory(_currentEvent.CategoryUID.Value)
			End If

			Dim group As [Group] = Nothing
			If _currentEvent.GroupUID.HasValue Then
				group = _repository.Groups.GetGroup(_currentEvent.GroupUID.Value)
			End If

			Return New Tuple(Of Category, [Group])(category, group)
		End Function

		Private Function GetEvents() As IList(Of ListEvent)
			' Events are sorted by start, then by the three id parts, then by name, giving a
			' stable order for events that share a start.
			Return _repository.Events.GetEvents(
					IntervalFilter.IntervalStart, IntervalFilter.IntervalEnd,
					_category?.CategoryUID, _group?.GroupUID,
					_filterMode = EventFilterModes.Templates).OrderBy(Function(ev) ev.EventStart).ThenBy(
				Function(ev) ev.IdPrefix).ThenBy(Function(ev) ev.Id).ThenBy(Function(ev) ev.IdSuffix).ThenBy(
				Function(ev) ev.Name).ToList()
		End Function

		Private Function GetPlans(eventId As Guid) As Tuple(Of IList(Of CopyablePlan), IList(Of NameValuePair(Of Date)))
			' Every copyable plan starts selected and keeping its employment, so copying
			' everything is the default.
			Dim data As List(Of CopyablePlan) = _repository.Plans.GetEventPlans(eventId).OrderBy(
				Function(plan) plan.From).ThenBy(Function(plan) plan.Until).Select(
				Function(plan) New CopyablePlan() With {
					.IsSelected = True,
					.Plan = plan,
					.UseEmployment = True}).ToList()

			' The HashSet makes each distinct Day appear once in Days, in order of first
			' appearance within the sorted plans. The label uses the current culture's day-name
			' abbreviation.
			Dim applied = New HashSet(Of Date)()
			Dim days As New List(Of NameValuePair(Of Date))()

			For Each copy In data
				Dim bookingDate = copy.Plan.Day

				If Not applied.Contains(bookingDate) Then
					days.Add(New NameValuePair(Of Date)(bookingDate.ToString("ddd dd.MM.yyyy"), bookingDate))
					applied.Add(bookingDate)
				End If
			Next

			Return New Tuple(Of IList(Of CopyablePlan), IList(Of NameValuePair(Of Date)))(data, days)
		End Function


		#End Region 'private helper


		#Region "support new plan creation"

		''' <summary>
		''' Only used when no entry of TargetDays is checked.
		''' </summary>
		Public Property TargetDay As Date
			Get
				Return _targetDay
			End Get
			Set(value As Date)
				If _targetDay = value Then Return

				_targetDay = value
				OnPropertyChanged(NameOf(TargetDay))
			End Set
		End Property

		Public ReadOnly Property TargetDays As ReadOnlyCollection(Of Selectable(Of Date))
			Get
				Return _targetDays
			End Get
		End Property

		Public Property IsSingleTargetDay As Boolean
			Get
				Return _isSingleTargetDay
			End Get
			Private Set(value As Boolean)
				If _isSingleTargetDay = value Then Return

				_isSingleTargetDay = value
				OnPropertyChanged(NameOf(IsSingleTargetDay))
			End Set
		End Property

		''' <summary>
		''' Counts how many target days are checked. It is changed only through
		''' TargetDay_SelectionChanged.
		''' </summary>
		Private _selectedTargetDays As Integer

		Private Sub TargetDay_SelectionChanged(sender As Selectable(Of Date))
			If sender.IsSelected Then
				_selectedTargetDays += 1
			Else
				_selectedTargetDays -= 1
			End If

			' Multi-day mode is active while at least one day is checked. Unchecking the last one
			' switches back to the single TargetDay.
			IsSingleTargetDay = _selectedTargetDays = 0
		End Sub


		''' <summary>
		''' Returns an empty array when no source event is selected or the selected day has no
		''' plans. Checked target days take priority over TargetDay.
		''' </summary>
		Public Function GetNewPlans() As IList(Of Plan)
			If _selectedEvent Is Nothing OrElse _plans Is Nothing OrElse _plans.Count = 0 Then Return New Plan() {}

			Dim targetDays As List(Of Date) = _targetDays.Where(Function(x) x.IsSelected).Select(
				Function(x) x.SelectableObject).ToList()

			If targetDays.Count > 0 Then Return GetNewPlansForDays(targetDays)

			Return GetNewPlansForTargetDay()
		End Function


		Private Function GetNewPlansForTargetDay() As IList(Of Plan)
			Dim newPlans As New List(Of Plan)()

			Dim eventId = _currentEvent?.EventUID

			For Each plan In _plans
				If Not plan.IsSelected Then Continue For

				' Each copy gets a new id, the current event, and the state values chosen in the
				' dialog, so source plans stay untouched.
				Dim newPlan = plan.Plan.Copy()

				newPlan.PlanId = Guid.NewGuid()
				newPlan.EventId = eventId
				newPlan.State = _selectedState
				newPlan.UnmannedPlanState = _selectedUnmannedState
				newPlan.Day = _targetDay

				' The time fields are moved by the whole-day gap between source and target. For
				' example, a source Day on the 5th and a target on the 8th give 3, so 08:00 on the
				' 5th becomes 08:00 on the 8th.
				Dim dayDiff = (newPlan.Day - plan.Plan.Day).Days
				SetPlanDayDifference(newPlan, dayDiff)

				' Without the employment, the copy gets an empty employment id and nickname.
				If Not plan.UseEmployment Then
					newPlan.EmploymentId = Guid.Empty
					newPlan.EmploymentNickname = String.Empty
				End If

				newPlans.Add(newPlan)
			Next

			Return newPlans
		End Function

		''' <summary>
		''' The outer loop runs over days, so the result is grouped by target day. Three days and
		''' two selected plans give six new plans.
		''' </summary>
		Private Function GetNewPlansForDays(days As IEnumerable(Of Date)) As IList(Of Plan)
			Dim newPlans As New List(Of Plan)()

			Dim eventId = _currentEvent?.EventUID

			For Each day As Date In days
				For Each plan In _plans
					If Not plan.IsSelected Then Continue For

					Dim newPlan = plan.Plan.Copy()

					newPlan.PlanId = Guid.NewGuid()
					newPlan.EventId = eventId
					newPlan.State = _selectedState
					newPlan.UnmannedPlanState = _selectedUnmannedState
					newPlan.Day = day

					Dim dayDiff = (newPlan.Day - plan.Plan.Day).Days
					SetPlanDayDifference(newPlan, dayDiff)

					If Not plan.UseEmployment Then
						newPlan.EmploymentId = Guid.Empty
						newPlan.EmploymentNickname = String.Empty
					End If

					newPlans.Add(newPlan)
				Next
			Next

			Return newPlans
		End Function

		''' <summary>
		''' All six nullable times move by the same number of days, keeping durations and breaks
		''' intact. Unset times stay unset, and a zero gap changes nothing.
		''' </summary>
		Private Shared Sub SetPlanDayDifference(plan As Plan, diffDays As Integer)
			If diffDays = 0 Then Return

			If plan.From.HasValue Then
				plan.From = plan.From.Value.AddDays(diffDays)
			End If

			If plan.Until.HasValue Then
				plan.Until = plan.Until.Value.AddDays(diffDays)
			End If

			If plan.Break1From.HasValue Then
				plan.Break1From = plan.Break1From.Value.AddDays(diffDays)
			End If

			If plan.Break1Until.HasValue Then
				plan.Break1Until = plan.Break1Until.Value.AddDays(diffDays)
			End If

			If plan.Break2From.HasValue Then
				plan.Break2From = plan.Break2From.Value.AddDays(diffDays)
			End If

			If plan.Break2Until.HasValue Then
				plan.Break2Until = plan.Break2Until.Value.AddDays(diffDays)
			End If
		End Sub

		#End Region 'support new plan creation


		#Region "initialization and update"

		Public Async Function SetCategoriesFilterAsync() As Task
			Dim result = _commands.GetSelectCategoryAndGroupCommand()?.GetCategoryAndGroup(
				KategorieTypen.Events, GruppeTypen.Events, True, True)
			' Returns with no change when the command or its result is Nothing.
			If result Is Nothing Then Return

			' A Guid.Empty id stands for "all", so it is stored as Nothing. GetEvents then sends
			' no filter, and the name properties show the localized "all" text.
			_category = If(result.Item1.CategoryUID = Guid.Empty, Nothing, result.Item1)
			_group = If(result.Item2.GroupUID = Guid.Empty, Nothing, result.Item2)

			OnPropertyChanged(NameOf(CategoryName))
			OnPropertyChanged(NameOf(GroupName))

			Await LoadEventsAsync()
		End Function


		Public Async Function InitializeAsync() As Task
			Try
				BusyOperations += 1
				' The repository lookup runs off the calling thread. The fields and notifications
				' are set after the Await, back on the caller's context.
				Dim result = Await Task.Run(Function() GetCategoryAndGroup())
				_category = result.Item1
				_group = result.Item2
				OnPropertyChanged(NameOf(CategoryName))
				OnPropertyChanged(NameOf(GroupName))
			Catch ex As Exception
				_services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingMetadata,
					ex, NameOf(InitializeAsync))
			Finally
				BusyOperations -= 1
			End Try
		End Function


		''' <summary>
		''' Gives the FilterMode setter a way to start a load. LoadEventsAsync catches its own
		''' errors, so none escape this async Sub.
		''' </summary>
		Private Async Sub TryLoadEventsAsync()
			Await LoadEventsAsync()
		End Sub

		Public Async Function LoadEventsAsync() As Task
			Try
				BusyOperations += 1
				Events = Await Task.Run(Function() GetEvents())
			Catch ex As Exception
				_services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingEvents, ex,
					NameOf(LoadEventsAsync))
			Finally
				BusyOperations -= 1
			End Try
		End Function


		''' <summary>
		''' Every call adds to the queue, but only the first one runs the loop. After each load the
		''' loop checks for newer requests and clears the queue before reloading, so only the latest
		''' selection loads. For example, selecting A, then B, then C while A loads gives one more
		''' load, for C.
		''' </summary>
		Private Async Sub LoadPlansAsync()
			If _selectedEvent Is Nothing Then
				_allPlans = New CopyablePlan() {}
				SetDayPlans()
				Return
			End If

			_queuedEvents.Add(_selectedEvent)
			If _isLoadingPlans Then Return

			Do While _queuedEvents.Count > 0
				_queuedEvents.Clear()
				If _selectedEvent Is Nothing Then Exit Do
				Await LoadEventPlans(_selectedEvent)
			Loop
		End Sub

		Private Async Function LoadEventPlans([event] As ListEvent) As Task
			Try
				BusyOperations += 1
				_isLoadingPlans = True

				Dim planData = Await Task.Run(Function() GetPlans([event].EventUID))

				' A result for an event that is no longer selected is discarded, so late loads
				' cannot overwrite newer data.
				If Equals([event], _selectedEvent) Then
					_allPlans = planData.Item1
					Days = planData.Item2
					SetDayPlans()
				End If
			Catch ex As Exception
				_services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingPlans, ex,
					NameOf(LoadEventPlans))
			Finally
				BusyOperations -= 1
				' Cleared in Finally, so a failed load does not block later requests.
				_isLoadingPlans = False
			End Try
		End Function

		#End Region 'initialization and update

	End Class
End Namespace
