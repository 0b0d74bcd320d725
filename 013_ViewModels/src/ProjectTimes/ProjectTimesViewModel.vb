' Shows and edits one day of worktime entries for the current user's employment. Entries for the
' chosen Day are loaded through the Stamping part of ITimesUnitOfWork into an observable list with
' one selected entry. The user can stamp or manually create entries and breaks, change times,
' notes, assignments and events, delete entries and print a report. Most repository calls run on a
' background task with BusyOperations raised around them, and failures go to the optional
' exception handler with a localized message. Changes to Day, the selection or the times re-raise
' the Can* flags through UpdateEnabledActions, and edits end in a save request.
Imports HumanResourcesEnums
Imports Models
Imports Models.Assignment
Imports Models.Events.Search
Imports Models.Reports
Imports Models.WorktimesStamping
Imports ViewModels.Reports

Namespace ProjectTimes
    Public Class ProjectTimesViewModel
        Inherits AutoSaveViewModelBase
        Implements IAutoSaveListener

#Region "Declarations"

        ''' <summary>
        ''' The only required dependency: loading, stamping, change tracking and saving all go
        ''' through it.
        ''' </summary>
        Private _repository As ITimesUnitOfWork
        ''' <summary>
        ''' May be Nothing, so every use goes through ?.; without it, names fall back to Nothing and
        ''' errors are not reported.
        ''' </summary>
        Private _services As ViewModels.Services.IServicesFactory
        ''' <summary>
        ''' Optional command factory for picking assignments and events and for printing; when it is
        ''' absent the matching Can* properties are False.
        ''' </summary>
        Private _commands As ITimesCommandFactory
        ''' <summary>
        ''' Only the date part matters for TimeCreationType, but the load and print ranges are built
        ''' from the full value.
        ''' </summary>
        Private _day As Date = Date.Today
        ''' <summary>
        ''' Replaced as a whole on each load, and changed in place by the stamp, create and delete
        ''' methods.
        ''' </summary>
        Private _worktimes As New ObjectModel.ObservableCollection(Of WorktimesStamping.Worktime)
        Private _selectedWorktime As WorktimesStamping.Worktime

#Region "Selected worktime actions conditions"

        ''' <summary>
        ''' Both switches start True and no code in this class assigns them, so here
        ''' TimeCreationType depends only on the date.
        ''' </summary>
        Private _canStampTimesForToday As Boolean = True
        Private _canManualyCreateTimesInPast As Boolean = True

#End Region

#End Region

#Region "Constructor"

        Public Sub New(repository As ITimesUnitOfWork,
                       Optional services As Services.IServicesFactory = Nothing,
                       Optional commands As ITimesCommandFactory = Nothing)
            ' Fails at construction so later calls can use the repository without null checks.
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            Me._repository = repository
            Me._services = services
            Me._commands = commands
            ' Registers the instance as its own auto-save listener, so a save request lands in
            ' SaveChanges below.
            AddListener(Me)
        End Sub

#End Region

#Region "Properties"

#Region "Filters"

        Public Property Day() As Date
            Get
                Return _day
            End Get
            Set(value As Date)
                ' Setting the same date does nothing, so no reload happens. A new date refreshes
                ' the action flags first and then starts the load without waiting for it, so the
                ' setter returns before the entries arrive.
                If Not Date.Equals(_day, value) Then
                    _day = value
                    OnPropertyChanged()
                    UpdateEnabledActions()
                    TryLoadWorktimes()
                End If
            End Set
        End Property

#End Region

#Region "Selected worktime"

        Public Property Worktimes As ObjectModel.ObservableCollection(Of WorktimesStamping.Worktime)
            Get
                Return _worktimes
            End Get
            Set(value As ObjectModel.ObservableCollection(Of WorktimesStamping.Worktime))
                ' ObservableCollection does not override Equals, so this compares by reference.
                ' Any new collection, such as the one each load creates, raises the change.
                If Not ObjectModel.ObservableCollection(Of WorktimesStamping.Worktime).Equals(_worktimes, value) Then
                    _worktimes = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Property SelectedWorktime() As WorktimesStamping.Worktime
            Get
                Return _selectedWorktime
            End Get
            Set(value As WorktimesStamping.Worktime)
                ' Every name, time and flag below is read from the selection, so all of them are
                ' raised when it changes.
                If Not WorktimesStamping.Worktime.Equals(_selectedWorktime, value) Then
                    _selectedWorktime = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(IsWorktimeSelected))
                    OnPropertyChanged(NameOf(BusinessName))
                    OnPropertyChanged(NameOf(DepartmentName))
                    OnPropertyChanged(NameOf(WorkplaceName))
                    OnPropertyChanged(NameOf(ActivityName))
                    OnPropertyChanged(NameOf(AssignmentsName))
                    OnPropertyChanged(NameOf(EventName))
                    OnPropertyChanged(NameOf(TimeNote))
                    OnPropertyChanged(NameOf(WorkedFrom))
                    OnPropertyChanged(NameOf(WorkedUntil))
                    UpdateEnabledActions()
                End If
            End Set
        End Property

        Public ReadOnly Property IsWorktimeSelected() As Boolean
            Get
                Return _selectedWorktime IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property BusinessName() As String
            Get
                ' Falls back to the localized NotAssigned text when nothing is selected or the
                ' entry has no business UID, and to Nothing when there are no services. The three
                ' properties below follow the same pattern.
                Return If(_selectedWorktime?.BusinessUID IsNot Nothing, _selectedWorktime?.BusinessName, _services?.GetLocalizationService()?.NotAssigned)
            End Get
        End Property

        Public ReadOnly Property DepartmentName() As String
            Get
                Return If(_selectedWorktime?.DepartmentUID IsNot Nothing, _selectedWorktime?.DepartmentName, _services?.GetLocalizationService()?.NotAssigned)
            End Get
        End Property

        Public ReadOnly Property WorkplaceName() As String
            Get
                Return If(_selectedWorktime?.WorkplaceUID IsNot Nothing, _selectedWorktime?.WorkplaceName, _services?.GetLocalizationService()?.NotAssigned)
            End Get
        End Property

        Public ReadOnly Property ActivityName() As String
            Get
                Return If(_selectedWorktime?.ActivityUID IsNot Nothing, _selectedWorktime?.ActivityName, _services?.GetLocalizationService()?.NotAssigned)
            End Get
        End Property

        Public ReadOnly Property EventName() As String
            Get
                ' After RemoveEvent clears EventUID, this shows NotAssigned even though EventName
                ' was also reset.
                Return If(_selectedWorktime?.EventUID IsNot Nothing, _selectedWorktime?.EventName, _services?.GetLocalizationService()?.NotAssigned)
            End Get
        End Property

        Public ReadOnly Property AssignmentsName() As String
            Get
                ' Joins the four names above, each with its own fallback. For example, an entry
                ' with only a business named Shop shows "Shop / X / X / X", where X is the
                ' localized NotAssigned text.
                Return $"{Me.BusinessName} / {Me.DepartmentName} / {Me.WorkplaceName} / {Me.ActivityName}"
            End Get
        End Property

        Public Property TimeNote() As String
            Get
                ' With no selection or a Nothing note, bindings get an empty string rather than
                ' Nothing.
                Return If(_selectedWorktime?.Note, String.Empty)
            End Get
            Set(value As String)
                ' With no selection the note is dropped, and OnWorktimeChanged then does nothing
                ' either.
                If Me.IsWorktimeSelected Then _selectedWorktime.Note = value
                OnWorktimeChanged()
            End Set
        End Property

        Public Property WorkedFrom() As Date
            Get
                ' With no selection this returns the current time, so a bound date field always
                ' has a value.
                Return If(_selectedWorktime?.WorkStart, Date.Now)
            End Get
            Set(ByVal value As Date)
                If Me.IsWorktimeSelected Then
                    ' TryChangeWorkTime runs without being awaited. The notification below can
                    ' therefore fire before the repository has applied the new start, and the list
                    ' refresh comes later from TryChangeWorkTime.
                    TryChangeWorkTime(value, Nothing, Nothing)
                    OnPropertyChanged()
                    UpdateEnabledActions()
                End If
            End Set
        End Property

        Public Property WorkedUntil() As Date?
            Get
                ' Nothing both when no entry is selected and when the selected entry has no end
                ' time.
                Return _selectedWorktime?.WorkEnd
            End Get
            Set(ByVal value As Date?)
                If Me.IsWorktimeSelected Then
                    TryChangeWorkTime(Nothing, value, Nothing)
                    OnPropertyChanged()
                    UpdateEnabledActions()
                End If
            End Set
        End Property

        Public Property Break() As Double?
            Get
                Return _selectedWorktime?.Break
            End Get
            Set(ByVal value As Double?)
                ' Only non-break entries take a break value, so setting it on a break row is
                ' ignored.
                If CanEditBreakValue Then
                    TryChangeWorkTime(Nothing, Nothing, value)
                    OnPropertyChanged()
                    UpdateEnabledActions()
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling property's name, so a call from TimeNote raises
        ''' TimeNote. Order: the repository marks the entry changed, HasChanges is set, a save is
        ''' requested, and then bindings are told.
        ''' </summary>
        Private Sub OnWorktimeChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            If Me.IsWorktimeSelected Then
                Me._repository.Stamping.MarkAsChanged(_selectedWorktime)
                Me.HasChanges = True
                Me.OnSaveChanges()
                OnPropertyChanged(propertyName)
            End If
        End Sub

#Region "ENABLED ACTIONS"

        ''' <summary>
        ''' Kdy mohu u denního času zobrazit tlačítka stopky? Pro v minulosti vytvářím ručně, pro dnešní den stampuju.
        ''' </summary>    
        Private Sub UpdateEnabledActions()
            ' Every flag below is derived from Day and the selection, so callers run this after
            ' changing either of them or the selected entry's state.
            OnPropertyChanged(NameOf(TimeCreationType))
            OnPropertyChanged(NameOf(CanStampOrCreateManualTime))
            OnPropertyChanged(NameOf(CanStamp))
            OnPropertyChanged(NameOf(CanEditTime))
            OnPropertyChanged(NameOf(CanStampEnd))
            OnPropertyChanged(NameOf(CanStampBreakStart))
            OnPropertyChanged(NameOf(CanStampBreakEnd))
            OnPropertyChanged(NameOf(CanDeleteWorktime))
            OnPropertyChanged(NameOf(CanCreateManualBreak))
            OnPropertyChanged(NameOf(CanEditBreakValue))
        End Sub

        ''' <summary>
        ''' Story time in days.
        ''' Today: Can add new stamp time.
        ''' Past (or future): Can create times manually.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property TimeCreationType() As CreateTimeType
            Get
                ' Worked case: Day today gives Stamp; Day yesterday gives CreateManualTime; Day
                ' tomorrow matches neither branch and gives NotAllow. Because .Date is compared, a
                ' time part on _day does not change the outcome.
                If Me._day.Date = Date.Today AndAlso Me._canStampTimesForToday Then
                    Return CreateTimeType.Stamp
                ElseIf Me._day.Date < Date.Today AndAlso Me._canManualyCreateTimesInPast Then
                    Return CreateTimeType.CreateManualTime
                Else
                    Return CreateTimeType.NotAllow
                End If
            End Get
        End Property

        Public ReadOnly Property CanStampOrCreateManualTime() As Boolean
            Get
                Return Me.TimeCreationType <> CreateTimeType.NotAllow
            End Get
        End Property

        Public ReadOnly Property CanStamp() As Boolean
            Get
                Return Me.TimeCreationType = CreateTimeType.Stamp
            End Get
        End Property

        ''' <summary>
        ''' Time editing follows the same day rule as creating times; there is no separate
        ''' condition.
        ''' </summary>
        Public ReadOnly Property CanEditTime() As Boolean
            Get
                Return Me.CanStampOrCreateManualTime
            End Get
        End Property

        Public ReadOnly Property CanStampEnd() As Boolean
            Get
                ' Ending work and starting a break share one condition: the entry must be
                ' Open.
                Return Me.CanStampOrCreateManualTime AndAlso
                       Me.IsWorktimeSelected AndAlso
                       Me._selectedWorktime.TypeState = WorktimeTypeState.Open
            End Get
        End Property

        Public ReadOnly Property CanStampBreakStart() As Boolean
            Get
                Return Me.CanStampOrCreateManualTime AndAlso
                       Me.IsWorktimeSelected AndAlso
                       Me._selectedWorktime.TypeState = WorktimeTypeState.Open
            End Get
        End Property

        Public ReadOnly Property CanStampBreakEnd() As Boolean
            Get
                ' Ending a break requires the selected row to be the open break itself, not its
                ' parent entry.
                Return Me.CanStampOrCreateManualTime AndAlso
                       Me.IsWorktimeSelected AndAlso
                       Me._selectedWorktime.TypeState = WorktimeTypeState.OpenBreak
            End Get
        End Property

        Public ReadOnly Property CanDeleteWorktime() As Boolean
            Get
                ' Deleting depends only on having a selection and an allowed day, not on the
                ' entry's state.
                Return Me.IsWorktimeSelected AndAlso
                       Me.TimeCreationType <> CreateTimeType.NotAllow
            End Get
        End Property

        Public ReadOnly Property CanCreateManualBreak() As Boolean
            Get
                ' Manual breaks are offered only on past days and only for a non-break entry,
                ' which becomes the break's parent.
                Return Me.IsWorktimeSelected AndAlso
                       Not Me._selectedWorktime.IsBreak AndAlso
                       Me.TimeCreationType = CreateTimeType.CreateManualTime
            End Get
        End Property

        Public ReadOnly Property CanEditBreakValue() As Boolean
            Get
                ' No day check here, so a break value can be edited on any day the entry is shown.
                Return Me.IsWorktimeSelected AndAlso
                       Not Me._selectedWorktime.IsBreak
            End Get
        End Property
#End Region

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Builds the assignment a new entry starts with. With a base entry, activity and workplace
        ''' are copied from it. Without one, they come from the user's employment defaults. Any
        ''' missing piece becomes Guid.Empty. The employment id is always the current user's, never
        ''' the base's. Callers run this inside their background task, so the employment lookup does
        ''' not block the UI thread.
        ''' </summary>
        Private Function GetNewTimePreset(Optional base As Worktime = Nothing) As WorktimeAssignmentPreset
            Dim hasBase As Boolean = (base IsNot Nothing)
            Dim userEmploymentId As Guid? = Me._services?.GetEnvironmentProvider()?.GetUserEmploymentId()
            Dim userEmployment As Models.Employees.Employment = Nothing
            ' Bylo zadáno z čeho se vycházet (base), nebo se jedná o nový čas inicializovanný z načtených assignments
            ' zkus načíst výchozí assignment co nejvíce zkráceneho assignmentu
            If Not hasBase AndAlso userEmploymentId.HasValue Then
                ' The employment is read only when there is no base and a user id is known.
                ' Otherwise userEmployment stays Nothing and the defaults fall to Guid.Empty.
                userEmployment = Me._repository.Employments.GetEmployment(userEmploymentId.Value)
            End If
            ' Pokud existuje tak vezmem pracoviště / aktivitu základy, jinak pracoviště výchozí
            Return New WorktimeAssignmentPreset With {
                .ActivityUID = If(hasBase, base.ActivityUID, If(userEmployment?.DefaultActivity, Guid.Empty)),
                .WorkplaceUID = If(hasBase, base.WorkplaceUID, If(userEmployment?.DefaultWorkplace, Guid.Empty)),
                .EmploymentUID = If(userEmploymentId.HasValue, userEmploymentId.GetValueOrDefault(), Guid.Empty)}
        End Function

#Region "Select assignment and events"

        Public ReadOnly Property CanSelectAssignents() As Boolean
            Get
                ' Needs both an available picker command and a selected entry, since the result is
                ' written onto that entry.
                Return Me._commands?.GetSelectAssignmentsCommand() IsNot Nothing AndAlso Me.IsWorktimeSelected
            End Get
        End Property
        Public Sub SelectAssignments()
            If Me.CanSelectAssignents Then
                ' The current UIDs are passed so the picker can start from them. A Nothing result
                ' leaves the entry unchanged.
                Dim assignments As Tuple(Of Business, Department, Workplace, Activity) = Me._commands?.GetSelectAssignmentsCommand().GetAssignmentFromAll(Me._selectedWorktime.BusinessUID, Me._selectedWorktime.DepartmentUID, Me._selectedWorktime.WorkplaceUID, Me._selectedWorktime.ActivityUID)
                If assignments IsNot Nothing Then
                    With Me._selectedWorktime
                        Dim newBusiness As Business = assignments.Item1
                        Dim newDepartment As Department = assignments.Item2
                        Dim newWorkplace As Workplace = assignments.Item3
                        Dim newActivity As Activity = assignments.Item4
                        ' Display fields are copied along with the UIDs, so the list row can be
                        ' redrawn without reloading from the repository.
                        .BusinessColor = newBusiness.Color
                        .BusinessName = newBusiness.Name
                        .BusinessShortname = newBusiness.ShortName
                        .BusinessSortId = newBusiness.SortId
                        .BusinessUID = newBusiness.BusinessUID
                        .DepartmentColor = newDepartment.Color
                        .DepartmentName = newDepartment.Name
                        .DepartmentShortname = newDepartment.Name
                        .DepartmentSortId = newDepartment.SortId
                        .DepartmentUID = newDepartment.DepartmentUID
                        .WorkplaceColor = newWorkplace.Color
                        .WorkplaceName = newWorkplace.Name
                        .WorkplaceShortname = newWorkplace.Name
                        .WorkplaceSortId = newWorkplace.SortId
                        .WorkplaceUID = newWorkplace.WorkplaceUID
                        .ActivityColor = newActivity.Color
                        .ActivityName = newActivity.Name
                        .ActivityShortname = newActivity.Name
                        .ActivitySortId = newActivity.SortId
                        .ActivityUID = newActivity.ActivityUID
                        ' This call marks the entry changed, requests a save and raises
                        ' BusinessName; the other names are raised directly. The list refresh
                        ' redraws the row itself.
                        OnWorktimeChanged(NameOf(BusinessName))
                        OnPropertyChanged(NameOf(DepartmentName))
                        OnPropertyChanged(NameOf(WorkplaceName))
                        OnPropertyChanged(NameOf(ActivityName))
                        Me.OnListContentChanged(NameOf(Worktimes))
                    End With
                End If
            End If
        End Sub

        Public ReadOnly Property CanSelectEvent() As Boolean
            Get
                Return Me._commands?.GetSelectEventCommand() IsNot Nothing AndAlso Me.IsWorktimeSelected
            End Get
        End Property
        Public Sub SelectEvent()
            If Me.CanSelectEvent Then
                ' The search is scoped to the selected day. A Nothing result is handled the same
                ' as RemoveEvent, so dismissing the search clears any event on the entry.
                Dim e As SearchEventResult = Me._commands?.GetSelectEventCommand().SearchEvent(Me._day)
                If e Is Nothing Then
                    RemoveEvent()
                Else
                    With Me._selectedWorktime
                        .EventColor = e.Color
                        .EventName = e.Name
                        .EventUID = e.EventUID
                        OnWorktimeChanged(NameOf(EventName))
                        Me.OnListContentChanged(NameOf(Worktimes))
                    End With
                End If
            End If
        End Sub

        Public Sub RemoveEvent()
            If Me.IsWorktimeSelected Then
                With Me._selectedWorktime
                    ' Clears the event UID and resets its color and name. EventName then shows the
                    ' NotAssigned fallback, and the change is saved like any other edit.
                    .EventColor = -1
                    .EventName = Me._services?.GetLocalizationService()?.NotAssigned
                    .EventUID = Nothing
                    OnWorktimeChanged(NameOf(EventName))
                    Me.OnListContentChanged(NameOf(Worktimes))
                End With
            End If
        End Sub

#End Region

        Public ReadOnly Property CanPrint() As Boolean
            Get
                Return Me._commands?.GetPrintReportCommand() IsNot Nothing
            End Get
        End Property

        Public Sub Print()
            If Me.CanPrint Then
                Dim dayStart As Date = Me._day
                ' For a midnight Day the range runs from 00:00 to 23:59 of that day. This matches
                ' the range LoadWorktimes uses.
                Dim dayEnd As Date = Me._day.AddHours(23).AddMinutes(59)
                Me._commands.GetPrintReportCommand().PrintReport(New ReportFilterPreset With {
                    .EmploymentId = If(Me._services?.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty),
                    .StartDate = dayStart,
                    .EndDate = dayEnd,
                    .VisibleReports = {HumanResourcesEnums.Reports.TimesReports}}, True)
            End If
        End Sub

        ''' <summary>
        ''' Async Sub, so the caller cannot wait for the save; SaveAsync handles its own errors.
        ''' </summary>
        Public Async Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
            Await Me.SaveAsync()
        End Sub

#Region "Try change time block"

        ''' <summary>
        ''' The list is copied with ToList before the background call, so the repository gets a
        ''' stable snapshot alongside the selected entry. Only the non-Nothing argument is meant to
        ''' change. Because this is Async Sub, property setters can call it but cannot observe when
        ''' it finishes.
        ''' </summary>
        Private Async Sub TryChangeWorkTime(newStart As Date?, newEnd As Date?, newBreak As Double?)
            If Not Me.IsWorktimeSelected Then Exit Sub
            Try
                ' A counter rather than a flag, so overlapping operations keep the busy state
                ' until the last one finishes.
                BusyOperations += 1
                Await Task.Factory.StartNew(Sub()
                                                Me._repository.Stamping.ChangeTime(Me._selectedWorktime, _worktimes.ToList(), newStart, newEnd, newBreak)
                                            End Sub)
                OnListContentChanged(NameOf(Worktimes))
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorChangingTimes, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Sub
#End Region

#Region "Load/Add Worktime block"
        ''' <summary>
        ''' The awaitable path for the first load; a change of Day uses the fire-and-forget
        ''' TryLoadWorktimes instead.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            Await LoadWorktimes()
        End Function


        Private Async Sub TryLoadWorktimes()
            Await LoadWorktimes()
        End Sub

        ''' <summary>
        ''' Updates repository worktime selected day intervals
        ''' </summary>
        Private Async Function LoadWorktimes() As Task
            Try
                BusyOperations += 1
                ' Same day range as Print, from the start of Day to 23:59.
                Dim dayStart As Date = Me._day
                Dim dayEnd As Date = Me._day.AddHours(23).AddMinutes(59)
                Dim loadedTimes As IList(Of WorktimesStamping.Worktime) =
                    Await Task.Factory.StartNew(Function() As IList(Of Worktime)
                                                    ' With no environment provider, entries are
                                                    ' requested for Guid.Empty.
                                                    Return Me._repository.Stamping.GetEmploymentTimes(If(Me._services?.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty), dayStart, dayEnd)
                                                End Function)
                ' A new collection replaces the old one rather than being filled in place, so the
                ' Worktimes setter raises its change.
                Me.Worktimes = New ObjectModel.ObservableCollection(Of Worktime)(loadedTimes)
                ' An empty day sets the selection to Nothing, which turns off all selection-based
                ' actions.
                Me.SelectedWorktime = loadedTimes.FirstOrDefault
                Me.OnFocusItemChanged(NameOf(Worktimes), Me._selectedWorktime)
                Me.UpdateEnabledActions()
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorLoadingWorktimes, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function
        Public Async Function StampAsync() As Task
            ' The current selection, if any, is the base, so the new stamp takes its workplace and
            ' activity. With no selection the employment defaults are used.
            Await StampNewTimeAsync(Me._selectedWorktime)
            OnListContentChanged(NameOf(Worktimes))
        End Function
        Public Async Function CreateManualTimeAsync() As Task
            Await Me.CreateNewManualTimeAsync(Me._selectedWorktime)
            OnListContentChanged(NameOf(Worktimes))
        End Function

        Private Async Function StampNewTimeAsync(Optional base As Worktime = Nothing) As Task
            Try
                BusyOperations += 1
                Dim newTime As Worktime = Await Task.Factory.StartNew(Function() As Worktime
                                                                          ' No time is passed, unlike the manual path, so the
                                                                          ' repository decides the stamp's time.
                                                                          Return Me._repository.Stamping.StampNewTime(GetNewTimePreset(base))
                                                                      End Function)
                ' Appended at the end of the list, then selected and focused so the next action
                ' targets it.
                Me._worktimes.Add(newTime)
                OnListContentChanged(NameOf(Worktimes))
                Me.SelectedWorktime = newTime
                Me.OnFocusItemChanged(NameOf(Worktimes), Me._selectedWorktime)
                Me.UpdateEnabledActions()
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorAddingWorktime, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' targetDay is never passed by the callers in this class, so the entry is always placed on
        ''' Day.
        ''' </summary>
        Private Async Function CreateNewManualTimeAsync(Optional base As Worktime = Nothing, Optional targetDay As Date? = Nothing) As Task
            Try
                BusyOperations += 1
                ' Nothing-valued ends are skipped by Max, and an empty list gives Nothing, which
                ' falls back to the current time.
                Dim lastWorktimeEnd As Date? = Me._worktimes?.Max(Function(s) s.WorkEnd)
                Dim lastEnd As Date = If(lastWorktimeEnd, Date.Now)
                ' The latest end time is moved onto the target day, and the new entry is started
                ' there. For example, if the latest entry ended at 14:30, the new one starts at
                ' 14:30 on Day.
                Dim timeEnd As Date = AddTimeToDate(If(targetDay, Me._day), lastEnd)
                Dim newTime As Worktime = Await Task.Factory.StartNew(Function() As Worktime
                                                                          Dim stampedTime As Worktime = Me._repository.Stamping.StampNewTime(GetNewTimePreset(base), timeEnd)
                                                                          ' A manual entry is closed right away one hour after
                                                                          ' its start: a 14:30 start ends at 15:30. If the
                                                                          ' repository returned Nothing, the hour is added to
                                                                          ' timeEnd instead.
                                                                          Dim stampEnd = If(stampedTime?.WorkStart, timeEnd).AddHours(1)
                                                                          Me._repository.Stamping.StampEndTime(stampedTime, stampEnd)
                                                                          Return stampedTime
                                                                      End Function)
                Me._worktimes.Add(newTime)
                OnListContentChanged(NameOf(Worktimes))
                Me.SelectedWorktime = newTime
                Me.OnFocusItemChanged(NameOf(Worktimes), Me._selectedWorktime)
                Me.UpdateEnabledActions()
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorAddingWorktime, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function StampTimeEndAsync() As Task
            Try
                BusyOperations += 1
                ' The check sits inside the Try, so BusyOperations is still raised and lowered
                ' when the action is not allowed.
                If Me.CanStampEnd Then
                    Await Task.Factory.StartNew(Sub()
                                                    ' No end time is passed, so the repository decides
                                                    ' it. The entry stays in the list and only its row
                                                    ' is refreshed.
                                                    _repository.Stamping.StampEndTime(Me._selectedWorktime)
                                                End Sub)
                    OnListContentChanged(NameOf(Worktimes))
                    Me.UpdateEnabledActions()
                End If
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorAddingWorktime, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function
#End Region

#Region "Breaks block"
        Public Async Function StampNewBreakAsync() As Task
            Try
                BusyOperations += 1
                If Me.CanStampBreakStart Then
                    Dim breakStart As Worktime = Await Task.Factory.StartNew(Of Worktime)(
                        Function()
                            ' The break becomes its own row. Selecting it afterwards makes
                            ' CanStampBreakEnd apply to that row.
                            Return _repository.Stamping.StampBreakStart(Me._selectedWorktime)
                        End Function)
                    Me._worktimes.Add(breakStart)
                    OnListContentChanged(NameOf(Worktimes))
                    Me.SelectedWorktime = breakStart
                    Me.OnFocusItemChanged(NameOf(Worktimes), Me._selectedWorktime)
                    Me.UpdateEnabledActions()
                End If
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorAddingWorktime, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function
        Public Async Function StampBreakEndAsync() As Task
            Try
                BusyOperations += 1
                If Me.CanStampBreakEnd Then
                    Await Task.Factory.StartNew(Sub()
                                                    _repository.Stamping.StampBreakEnd(Me._selectedWorktime)
                                                    ' The parent is the loaded row whose TimeUID equals
                                                    ' the break's ParentUID. UpdateBreaks runs on it
                                                    ' only when the parent is in the list for this day.
                                                    Dim timeBreaked = _worktimes.FirstOrDefault(Function(s) s.TimeUID = _selectedWorktime.ParentUID)
                                                    If timeBreaked IsNot Nothing Then _repository.Stamping.UpdateBreaks(timeBreaked)
                                                End Sub)
                    Me.OnListContentChanged(NameOf(Worktimes))
                    Me.UpdateEnabledActions()
                End If
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorAddingWorktime, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function CreateManualBreakAsync() As Task
            Try
                BusyOperations += 1
                If Me.CanCreateManualBreak Then
                    ' The current time of day is moved onto Day, to serve as the end of an entry
                    ' that has no WorkEnd yet.
                    Dim nowOnDay = AddTimeToDate(Me._day, Date.Now)
                    ' The break is placed at the point GetDateAverage returns for the entry's
                    ' start and end (or the moved current time).
                    Dim middle = Me.GetDateAverage(Me._selectedWorktime.WorkStart, If(Me._selectedWorktime.WorkEnd, nowOnDay))
                    Dim newBreak As Worktime = Await Task.Factory.StartNew(Of Worktime)(
                        Function()
                            Dim destinationBreak = Me._repository.Stamping.StampBreakStart(Me._selectedWorktime, middle)
                            ' The manual break lasts 15 minutes from its start. For example, a
                            ' break starting at 12:00 ends at 12:15. The parent's breaks are then
                            ' updated in the same background step.
                            Dim breakEndTime = If(destinationBreak?.WorkStart, middle).AddMinutes(15)
                            Me._repository.Stamping.StampBreakEnd(destinationBreak, breakEndTime)
                            Me._repository.Stamping.UpdateBreaks(Me._selectedWorktime)
                            Return destinationBreak
                        End Function)
                    Me._worktimes.Add(newBreak)
                    OnListContentChanged(NameOf(Worktimes))
                    Me.SelectedWorktime = newBreak
                    Me.OnFocusItemChanged(NameOf(Worktimes), Me._selectedWorktime)
                    Me.UpdateEnabledActions()
                End If
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorAddingWorktime, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function DeleteWorktimeAsync() As Task
            Try
                BusyOperations += 1
                If Me.CanDeleteWorktime Then
                    ' Breaks and ordinary entries are deleted differently: a break also updates
                    ' its parent, and an entry also takes its breaks with it.
                    If Me._selectedWorktime.IsBreak Then
                        Me._repository.Stamping.Delete(Me._selectedWorktime)
                        Dim breaked As Worktime = Me._worktimes.FirstOrDefault(Function(s) s.TimeUID = Me._selectedWorktime.ParentUID)
                        If breaked IsNot Nothing Then
                            Await Task.Factory.StartNew(Sub()
                                                            ' The deleted break's UID is passed along with the
                                                            ' parent when its breaks are updated.
                                                            Me._repository.Stamping.UpdateBreaks(breaked, {Me._selectedWorktime.TimeUID})
                                                        End Sub)
                        End If
                        Me._worktimes.Remove(Me._selectedWorktime)
                    Else
                        ' Child rows (ParentUID equal to the selected TimeUID) are deleted before
                        ' the entry itself. index is lowered after each removal because the
                        ' following items shift down by one.
                        For index = 0 To Me._worktimes.Count - 1
                            Dim timeItem = Me._worktimes(index)
                            If timeItem.ParentUID = Me._selectedWorktime.TimeUID Then
                                Me._repository.Stamping.Delete(timeItem)
                                Me._worktimes.Remove(timeItem)
                                index -= 1
                            End If
                            If index >= Me._worktimes.Count - 1 Then Exit For
                        Next
                        Me._repository.Stamping.Delete(Me._selectedWorktime)
                        Me._worktimes.Remove(Me._selectedWorktime)
                    End If
                    ' The deletions are saved through the auto-save request, not by an explicit
                    ' call to SaveAsync.
                    Me.OnSaveChanges()
                    Me.UpdateEnabledActions()
                    Me.OnListContentChanged(NameOf(Worktimes))
                End If
            Catch ex As Exception
                ' The error text depends on whether the selected row was a break; with no
                ' selection it counts as a time.
                Dim isBreak As Boolean = If(Me._selectedWorktime?.IsBreak, False)
                Me._services?.GetExceptionHandler()?.HandleException(If(isBreak, Me._services?.GetLocalizationService()?.ErrorDeletingBreak, Me._services?.GetLocalizationService()?.ErrorDeletingTime), ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region

        Public Async Function SaveAsync() As Task

            Try
                BusyOperations += 1
                ' Runs every pending repository change on a background task, including entries
                ' marked through OnWorktimeChanged.
                Await Task.Factory.StartNew(Sub()
                                                Me._repository.SaveChanges()
                                            End Sub)
                ' Reached only when saving succeeds; after a failure HasChanges stays True.
                Me.HasChanges = False
            Catch ex As Exception
                Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.ErrorSavingData, ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function
#End Region

    End Class
End Namespace
