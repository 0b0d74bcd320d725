' Loads the sprints the logged-on employment belongs to, lets the user edit the selected sprint
' and its participants, and acts as a task filter for a board. InitializeAsync loads the sprints,
' which selects the first one; each selection raises change notifications, loads that sprint's
' participants, checks that the sprint has a leader and sends its name and id to the filter view
' through events. Every edit writes straight into the selected Sprint or SprintParticipant model.
' It then marks the model changed in the unit of work, sets HasChanges and calls OnSaveChanges,
' unless _isInitializing is set. Initialization also merges the participants' absences into day
' ranges and builds resource rows from the participants of all loaded sprints. Shared state is
' _selectedSprint, _participants, _selectedParticipant and the _isInitializing flag.
Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports ViewModels.Services
Imports Models.TaskManagement
Imports Models.Common
Imports Models.Solrotro
Imports NodaTime
Imports Models.Employees
Imports Models.Feeds
Imports ViewModels.Employees.Command
Imports ViewModels.Assignments.Commands
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.Solrotro.Tasks

Namespace Solrotro
Public Class SolroTroSprintsViewModel
    Inherits AutoSaveViewModelBase
    Implements ITaskFilterViewModel

    ''' <summary>
    ''' Unit of work behind every load, add, remove, delete and MarkAsChanged call; the constructor
    ''' throws if it is Nothing.
    ''' </summary>
    Private _repository As Models.Solrotro.ISolrotroUnitOfWork
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    Private _options As SolrotroUserOptions
    ''' <summary>
    ''' Employment of the logged-on user: it filters which sprints load, decides UserCanEditSprint
    ''' and becomes the leader of sprints created by AddSprint.
    ''' </summary>
    Private _userEmplyomentUID As Guid

    ''' <summary>
    ''' Only repository and userEmploymentUID are required. Services may be Nothing and are used
    ''' through ?., so their texts come out Nothing. Missing select commands make CanAddParticipant,
    ''' CanSelectSymbol or CanSelectAssignment false, or make SelectCategoryGroup do nothing.
    ''' </summary>
    Public Sub New(repository As Models.Solrotro.ISolrotroUnitOfWork, userEmploymentUID As Guid, Optional options As SolrotroUserOptions = Nothing, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing, Optional enumNamesService As IEnumNamesService = Nothing, Optional selecteEmploymentCommand As ISelectEmploymentCommand = Nothing, Optional selectSymbolCommand As ISelectSymbolCommand = Nothing, Optional selectAssignmentCommand As ISelectAssignmentCommand = Nothing, Optional selectCategoryGroupCommand As ISelectCategoryGroupCommand = Nothing)

        If repository Is Nothing Then
            Throw New ArgumentNullException(NameOf(repository))
        End If

        ' Comparing a Guid with Nothing compares it with Guid.Empty, so an empty employment id is
        ' rejected here.
        If userEmploymentUID = Nothing Then
            Throw New ArgumentNullException(NameOf(userEmploymentUID))
        End If

        _repository = repository
        _userEmplyomentUID = userEmploymentUID
        _options = options

        'Services
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService

        _selecteEmploymentCommand = selecteEmploymentCommand
        _selectSymbolCommand = selectSymbolCommand
        _selectAssignmentCommand = selectAssignmentCommand
        _selectCategoryGroupCommand = selectCategoryGroupCommand

        ' Builds one name/value pair per enum value for binding; without enumNamesService the
        ' names are Nothing but every value is still listed.
        _sprintStates = NameValuePair(Of SprintStatuswerte).CreateList(Of Integer)(Function(s) enumNamesService?.GetName(s), Function(s) s.Value)
        _sprintPriorities = NameValuePair(Of SprintPrioritäten).CreateList(Of Integer)(Function(s) enumNamesService?.GetName(s), Function(s) s.Value)
        _participantTyps = NameValuePair(Of SprintTeilnehmerTypen).CreateList(Of Integer)(Function(s) enumNamesService?.GetName(s), Function(s) s.Value)
    End Sub

#Region "Properties"


    Public ReadOnly Property SprintStates As IReadOnlyCollection(Of NameValuePair(Of SprintStatuswerte))
        Get
            Return _sprintStates
        End Get
    End Property

    Public ReadOnly Property SprintPriorities As IReadOnlyCollection(Of NameValuePair(Of SprintPrioritäten))
        Get
            Return _sprintPriorities
        End Get
    End Property
    Public ReadOnly Property ParticipantTyps As IReadOnlyCollection(Of NameValuePair(Of SprintTeilnehmerTypen))
        Get
            Return _participantTyps
        End Get
    End Property

    Private _sprintStates As List(Of NameValuePair(Of SprintStatuswerte))
    Private _sprintPriorities As List(Of NameValuePair(Of SprintPrioritäten))
    Private _participantTyps As List(Of NameValuePair(Of SprintTeilnehmerTypen))

#End Region

#Region "Sprint list"
    'Gibt die ID des Bereichs an, in dem alle Sprints als Element hinzugefügt
    'Sind
    Public ReadOnly Property SprintResourceID As Guid
        Get
            Return _sprintResourceID
        End Get
    End Property
    ''' <summary>
    ''' Fresh id per view model instance; LoadResources uses it as the ResourceId of the "Sprints"
    ''' row so consumers can tell that row apart.
    ''' </summary>
    Private _sprintResourceID As Guid = Guid.NewGuid

    Public Event SprintsChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Raised by the Sprints setter each time the collection instance is replaced.
    ''' </summary>
    Public Sub OnSprintsChanged()
        RaiseEvent SprintsChanged(Me, New EventArgs)
    End Sub
#End Region

#Region "Sprint Details"

    ''' <summary>
    ''' Equality is by reference, so assigning the same collection instance again does nothing. A
    ''' new collection raises FilterChanged and SprintsChanged and then selects the first sprint, or
    ''' Nothing when it is empty, which starts the participant load for it.
    ''' </summary>
    Public Property Sprints As ObservableCollection(Of Sprint)
        Get
            Return _sprints
        End Get
        Set(value As ObservableCollection(Of Sprint))
            If Not Object.Equals(_sprints, value) Then
                _sprints = value
                OnPropertyChanged()

                ' These events fire before the selection is reset, so listeners see the new list
                ' while SelectedSprint still refers to the previous sprint.
                OnFilterChanged()
                OnSprintsChanged()

                'Reset Selection
                SelectedSprint = value.FirstOrDefault
            End If
        End Set
    End Property
    Private _sprints As New ObservableCollection(Of Sprint)

    ''' <summary>
    ''' Every property that proxies the selected sprint is re-notified here, because their getters
    ''' read _selectedSprint and would otherwise show stale values.
    ''' </summary>
    Public Property SelectedSprint As Sprint
        Get
            Return _selectedSprint
        End Get
        Set(value As Sprint)
            If Not Object.Equals(_selectedSprint, value) Then
                _selectedSprint = value
                OnPropertyChanged()
                OnPropertyChanged(NameOf(IsSprintSelected))
                OnPropertyChanged(NameOf(Name))
                OnPropertyChanged(NameOf(ShortName))
                OnPropertyChanged(NameOf(SortId))
                OnPropertyChanged(NameOf(Color))
                OnPropertyChanged(NameOf(State))
                OnPropertyChanged(NameOf(Priority))

                OnPropertyChanged(NameOf(StartDate))
                OnPropertyChanged(NameOf(EndDate))
                OnPropertyChanged(NameOf(PlannedStart))
                OnPropertyChanged(NameOf(PlannedEnd))

                OnPropertyChanged(NameOf(BusinessName))
                OnPropertyChanged(NameOf(DepartmentName))
                OnPropertyChanged(NameOf(CategoryGroupName))
                OnPropertyChanged(NameOf(Symbol))

                OnPropertyChanged(NameOf(CanAddParticipant))
                OnPropertyChanged(NameOf(CanSelectSymbol))

                ' TryLoadParticipants is an Async Sub, so the setter returns before participants
                ' are loaded; the leader check and UserCanEditSprint are updated when the load
                ' completes.
                TryLoadParticipants()

                'Inform the filter view um die Auswahl zu ändern
                SetSprintNameAsHeader()

                ' When deselecting, FocusedContentChanged and LinkChanged are not raised, while
                ' the header is still sent, as Nothing.
                If value IsNot Nothing Then
                    RaiseEvent FocusedContentChanged(Me, value.SprintUID)
                    OnLinkChanged(value.SprintUID)
                End If

            End If
        End Set
    End Property
    Private _selectedSprint As Sprint

    Public ReadOnly Property IsSprintSelected As Boolean
        Get
            Return _selectedSprint IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Takes the user's entries in the current participant list and keeps the one ranked highest by
    ''' Hierarchies.Solrotro.GetLevel; editing is allowed only if that entry is Leiter. Example: a
    ''' user listed once as Mitarbeiter gets False, and a user not listed at all gets False.
    ''' </summary>
    Public ReadOnly Property UserCanEditSprint As Boolean
        Get
            Dim parti = _participants.Where(Function(s) s.EmploymentUID = _userEmplyomentUID).OrderByDescending(Function(s) HumanResourcesEnums.Hierarchies.Solrotro.GetLevel(s.Typ)).FirstOrDefault

            If parti Is Nothing Then Return False
            Return parti.Typ = SprintTeilnehmerTypen.Leiter
        End Get
    End Property

    ''' <summary>
    ''' Getters read from the selected sprint and fall back when none is selected. Setters act only
    ''' with a selection and a differing value, then go through OnSprintChanged, which also raises
    ''' the notification for this property through CallerMemberName.
    ''' </summary>
    Public Property Name As String
        Get
            Return _selectedSprint?.Name
        End Get
        Set(value As String)
            If IsSprintSelected AndAlso Not Object.Equals(_selectedSprint.Name, value) Then
                ' The change check uses the raw input; the value stored is the result of
                ' GetCuttedString with a limit of 50.
                value = GetCuttedString(value, 50)
                _selectedSprint.Name = value
                OnSprintChanged()
            End If
        End Set
    End Property
    Public Property ShortName As String
        Get
            Return _selectedSprint?.ShortName
        End Get
        Set(value As String)
            If IsSprintSelected And Not Object.Equals(_selectedSprint?.ShortName, value) Then
                ' Same as Name, but with a limit of 10 for GetCuttedString.
                value = GetCuttedString(value, 10)
                _selectedSprint.ShortName = value
                OnSprintChanged()
            End If
        End Set
    End Property

    Public Property SortId As Integer
        Get
            Return If(_selectedSprint?.SortId, 0)
        End Get
        Set(value As Integer)
            If IsSprintSelected AndAlso _selectedSprint.SortId <> value Then
                _selectedSprint.SortId = value
                OnSprintChanged()
            End If
        End Set
    End Property
    Public Property Color As Integer
        Get
            ' -1 without a selection, the same Color that AddSprint gives new sprints.
            Return If(_selectedSprint?.Color, -1)
        End Get
        Set(value As Integer)
            If IsSprintSelected AndAlso _selectedSprint.Color <> value Then
                _selectedSprint.Color = value
                OnSprintChanged()
            End If
        End Set
    End Property

    Public Property State As SprintStatuswerte
        Get
            ' Without a selection this returns the SprintStatuswerte value 0.
            Return If(_selectedSprint?.State, 0)
        End Get
        Set(value As SprintStatuswerte)
            If IsSprintSelected AndAlso _selectedSprint.State <> value Then
                _selectedSprint.State = value
                OnSprintChanged()
            End If
        End Set
    End Property

    Public Property Priority As SprintPrioritäten
        Get
            ' Falls back to keine, the same priority AddSprint gives new sprints.
            Return If(_selectedSprint?.Priority, SprintPrioritäten.keine)
        End Get
        Set(value As SprintPrioritäten)
            If IsSprintSelected AndAlso _selectedSprint?.Priority <> value Then
                _selectedSprint.Priority = value
                OnSprintChanged()
            End If
        End Set
    End Property

    'Zeitdaten
    Public Property StartDate As Date?
        Get
            Return _selectedSprint?.StartDate
        End Get
        Set(value As Date?)
            ' Nullable.Equals treats two Nothing values as equal, so clearing an already empty
            ' date does not mark the sprint changed; the other three date setters work the same
            ' way.
            If IsSprintSelected AndAlso Not Nullable.Equals(_selectedSprint.StartDate, value) Then
                _selectedSprint.StartDate = value
                OnSprintChanged()
            End If
        End Set
    End Property

    Public Property EndDate As Date?
        Get
            Return _selectedSprint?.EndDate
        End Get
        Set(value As Date?)
            If IsSprintSelected AndAlso Not Nullable.Equals(_selectedSprint.EndDate, value) Then
                _selectedSprint.EndDate = value
                OnSprintChanged()
            End If
        End Set
    End Property

    Public Property PlannedStart As Date?
        Get
            Return _selectedSprint?.PlannedStart
        End Get
        Set(value As Date?)
            If IsSprintSelected AndAlso Not Nullable.Equals(_selectedSprint.PlannedStart, value) Then
                _selectedSprint.PlannedStart = value
                OnSprintChanged()
            End If
        End Set
    End Property

    Public Property PlannedEnd As Date?
        Get
            Return _selectedSprint?.PlannedEnd
        End Get
        Set(value As Date?)
            If IsSprintSelected AndAlso Not Nullable.Equals(_selectedSprint.PlannedEnd, value) Then
                _selectedSprint.PlannedEnd = value
                OnSprintChanged()
            End If
        End Set
    End Property

    'Zuordnung
    Public ReadOnly Property BusinessName As String
        Get
            ' Falls back to the localized NotAssigned text when no sprint is selected or the
            ' sprint has no business name; DepartmentName works the same way.
            Return If(_selectedSprint?.BusinessName, _localizationService?.NotAssigned)
        End Get
    End Property

    Public ReadOnly Property DepartmentName As String
        Get
            Return If(_selectedSprint?.DepartmentName, _localizationService?.NotAssigned)
        End Get
    End Property

    Public ReadOnly Property Symbol As Byte()
        Get
            Return If(_selectedSprint?.Symbol, Nothing)
        End Get
    End Property
    Public ReadOnly Property CategoryGroupName As String
        Get
            ' Builds "category / group". Each half shows the stored name only when its UID is set
            ' and not Guid.Empty, and otherwise shows the localized long "no category" or "no
            ' group" text. Example: a set CategoryUID and an empty GroupUID give "<CategoryName> /
            ' <NoGroupLongName>".
            Return $"{If(Not _selectedSprint?.CategoryUID Is Nothing AndAlso _selectedSprint?.CategoryUID <> Guid.Empty, _selectedSprint?.CategoryName, _localizationService?.NoCategoryLongName)} / {If(Not _selectedSprint?.GroupUID Is Nothing AndAlso _selectedSprint?.GroupUID <> Guid.Empty, _selectedSprint?.GroupName, _localizationService?.NoGroupLongName)}"
        End Get
    End Property


    ''' <summary>
    ''' Shared tail of every sprint edit: marks the selected sprint changed, sets HasChanges, calls
    ''' OnSaveChanges outside initialization and raises PropertyChanged. The name comes from
    ''' CallerMemberName, or from the argument when a method such as SelectSymbol passes it. Without
    ''' a selection, nothing happens.
    ''' </summary>
    Private Sub OnSprintChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        If Me.IsSprintSelected Then
            _repository.Sprints.MarkAsChanged(_selectedSprint)
            HasChanges = True

            'no save actions during initialization
            If Not _isInitializing Then
                OnSaveChanges()
            End If

            OnPropertyChanged(propertyName)
        End If
    End Sub



#End Region

#Region "Participants"

    ''' <summary>
    ''' Rows produced by LoadResources: a vacations parent row, one child row per distinct
    ''' participant employment, then the Sprints row.
    ''' </summary>
    Public ReadOnly Property Resources As IReadOnlyCollection(Of Resource)
        Get
            Return _resources
        End Get
    End Property
    Private _resources As New List(Of Resource)

    ''' <summary>
    ''' Merged absence ranges set by LoadAbsenceRanges during InitializeAsync.
    ''' </summary>
    Public ReadOnly Property Absences As IReadOnlyCollection(Of AbsenceRange)
        Get
            Return _absences
        End Get
    End Property
    Private _absences As New List(Of AbsenceRange)

    Public Property Participants As ObservableCollection(Of SprintParticipant)
        Get
            Return _participants
        End Get
        Set(value As ObservableCollection(Of SprintParticipant))
            ' The backing field _selectedParticipant is set directly, so the SelectedParticipant
            ' notifications (IsParticipantSelected, ParticipantTyp and so on) are not raised by
            ' this setter.
            If Not Object.Equals(_participants, value) Then
                _participants = value
                OnPropertyChanged()

                _selectedParticipant = value.FirstOrDefault
            End If
        End Set
    End Property
    Private _participants As New ObservableCollection(Of SprintParticipant)

    Public Property SelectedParticipant As SprintParticipant
        Get
            Return _selectedParticipant
        End Get
        Set(value As SprintParticipant)
            If Not Object.Equals(_selectedParticipant, value) Then
                _selectedParticipant = value
                OnPropertyChanged()
                OnPropertyChanged(NameOf(IsParticipantSelected))
                OnPropertyChanged(NameOf(ParticipantFunction))
                OnPropertyChanged(NameOf(ParticipantTyp))
                OnPropertyChanged(NameOf(ParticipantSortId))
            End If
        End Set
    End Property
    Private _selectedParticipant As SprintParticipant


    Public ReadOnly Property IsParticipantSelected As Boolean
        Get
            Return _selectedParticipant IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same proxy pattern as the sprint properties, against the selected participant and
    ''' OnParticipantChanged.
    ''' </summary>
    Public Property ParticipantFunction As String
        Get
            Return _selectedParticipant?.Function
        End Get
        Set(value As String)

            ' VB string <> treats Nothing and "" as equal, so switching between them is not a
            ' change.
            If IsParticipantSelected AndAlso _selectedParticipant.Function <> value Then
                ' Stored through GetCuttedString with a limit of 255.
                value = GetCuttedString(value, 255)
                _selectedParticipant.Function = value
                OnParticipantChanged()
            End If
        End Set
    End Property

    Public Property ParticipantTyp As SprintTeilnehmerTypen
        Get
            Return If(_selectedParticipant?.Typ, 0)
        End Get
        Set(value As SprintTeilnehmerTypen)
            If IsParticipantSelected AndAlso _selectedParticipant.Typ <> value Then
                _selectedParticipant.Typ = value
                OnParticipantChanged()
                ' Example: demoting the only Leiter to Mitarbeiter stores the change, then
                ' CheckSprintHasLeader finds no leader and sets ParticipantTyp back to Leiter on
                ' the same selected participant, which re-enters this setter once more.
                CheckSprintHasLeader()
            End If
        End Set
    End Property

    Public Property ParticipantSortId As Integer
        Get
            Return If(_selectedParticipant?.SortId, 0)
        End Get
        Set(value As Integer)
            If IsParticipantSelected AndAlso Not _selectedParticipant.SortId = value Then
                _selectedParticipant.SortId = value
                OnParticipantChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Participant counterpart of OnSprintChanged: mark changed, set HasChanges, save outside
    ''' initialization and notify; without a selected participant, nothing happens.
    ''' </summary>
    Private Sub OnParticipantChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        If Me.IsParticipantSelected Then
            _repository.SprintParticipants.MarkAsChanged(_selectedParticipant)
            HasChanges = True

            'no save actions during initialization
            If Not _isInitializing Then
                OnSaveChanges()
            End If

            OnPropertyChanged(propertyName)
        End If
    End Sub

    ''' <summary>
    ''' Started from the SelectedSprint setter without being awaited; after loading, it enforces a
    ''' leader and re-evaluates UserCanEditSprint for the new list.
    ''' </summary>
    Private Async Sub TryLoadParticipants()
        If IsSprintSelected Then
            Await LoadParticipants(_selectedSprint.SprintUID)

            CheckSprintHasLeader()
            OnPropertyChanged(NameOf(UserCanEditSprint))
        End If
    End Sub

    ''' <summary>
    ''' Queries one sprint's participants on a background task, sorted by SortId, and replaces
    ''' Participants with them. On an exception the handler gets the localized loading error and the
    ''' previous list stays; IsBusy is reset in Finally either way.
    ''' </summary>
    Private Async Function LoadParticipants(sprintId As Guid) As Task
        Try
            Me.IsBusy = True

            Dim participants = Await Task.Factory.StartNew(Function()
                                                               Return _repository.SprintParticipants.GetParticipants(sprintId).OrderBy(Function(s) s.SortId)
                                                           End Function)

            ' Going through the Participants setter makes the first loaded participant the
            ' selected one, which the leader check relies on to promote through ParticipantTyp.
            Me.Participants = New ObservableCollection(Of SprintParticipant)(participants)

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingParticipants, ex, NameOf(LoadParticipants))
        Finally
            Me.IsBusy = False
        End Try
    End Function

#End Region

#Region "Comands"

    ''' <summary>
    ''' If no participant in the current list is Leiter, this reports ErrorHasNoLeader and promotes
    ''' someone. That is the selected participant, through ParticipantTyp and OnParticipantChanged,
    ''' or else the first participant directly. An empty list only reports the error.
    ''' </summary>
    Private Sub CheckSprintHasLeader()
        If _participants.Where(Function(s) s.Typ = SprintTeilnehmerTypen.Leiter).Count <= 0 Then
            _exceptionHandler?.HandleException(_localizationService?.ErrorHasNoLeader(True))

            'Promote leader
            If IsParticipantSelected Then
                Me.ParticipantTyp = SprintTeilnehmerTypen.Leiter
            Else
                'else promote first
                Dim sprintLeader = _participants.FirstOrDefault

                ' This branch sets Typ on the model itself, so it marks the participant and calls
                ' OnSaveChanges here instead of going through OnParticipantChanged.
                If sprintLeader IsNot Nothing Then
                    sprintLeader.Typ = SprintTeilnehmerTypen.Leiter
                    _repository.SprintParticipants.MarkAsChanged(sprintLeader)
                    OnSaveChanges()
                End If
            End If

            ' Raised explicitly because the direct promotion does not pass through a property
            ' setter.
            OnPropertyChanged(NameOf(UserCanEditSprint))
            OnPropertyChanged(NameOf(ParticipantTyp))
        End If
    End Sub

#Region "Initialization"

    ''' <summary>
    ''' True only while InitializeAsync runs; OnSprintChanged and OnParticipantChanged skip
    ''' OnSaveChanges while it is set.
    ''' </summary>
    Dim _isInitializing As Boolean

    ''' <summary>
    ''' Order matters here. Sprints load first, which selects the first sprint and starts its
    ''' participant load. Absences are computed from the loaded sprints' date span. Finally, the
    ''' participants of all loaded sprints feed LoadResources.
    ''' </summary>
    Public Async Function InitializeAsync() As Task

        _isInitializing = True

        Await LoadSprintsAsync()
        Await LoadAbsenceRanges(_sprints)

        Dim parti = Await Task.Factory.StartNew(Function()

                                                    ' Participants of every loaded sprint, not only the
                                                    ' selected one, so the resource rows cover all of
                                                    ' them.
                                                    Return _repository.SprintParticipants.GetParticipants(_sprints.Select(Function(s) s.SprintUID))
                                                End Function)

        LoadResources(parti)

        _isInitializing = False
    End Function

#End Region

#Region "Add/Delete"

    ''' <summary>
    ''' Raised after add, remove, reload and SetSelectedContent so the view can scroll to the
    ''' current sprint.
    ''' </summary>
    Public Event FocusSprint(ByVal sender As Object)

    ''' <summary>
    ''' Creates a sprint for the current calendar week. It is planned from GetFirstDayOfWeek to
    ''' GetLastDayOfWeek of today, state Gestartet, with Guid.Empty business and department and the
    ''' localized "all" names. Example: in week 7 it is named "Tasks (KW7)" with the short name
    ''' "KW7".
    ''' </summary>
    Public Sub AddSprint()

        'Create Sprint
        Dim sprint As New Sprint With {
            .BusinessName = _localizationService?.AllBusinesses,
            .BusinessUID = Guid.Empty,
            .Color = -1,
            .DepartmentName = _localizationService?.AllDepartments,
            .DepartmentUID = Guid.Empty,
            .PlannedEnd = GetLastDayOfWeek(Date.Today),
            .Name = $"Tasks (KW{GetCalendarWeek(Date.Today)})",
            .Priority = SprintPrioritäten.keine,
            .ShortName = $"KW{GetCalendarWeek(Date.Today)}",
            .SortId = 0,
            .SprintUID = Guid.NewGuid(),
            .PlannedStart = GetFirstDayOfWeek(Date.Today),
            .State = SprintStatuswerte.Gestartet
        }

        'Add logged on user as sprint leader
        Dim employment = _repository.Employments.GetItem(Me._userEmplyomentUID)

        ' The user's employment becomes the Leiter; if it cannot be found, the new sprint is
        ' discarded and nothing is stored, shown or saved.
        If employment IsNot Nothing Then
            Dim teil As New SprintParticipant With {
        .EmploymentImage = employment.UserIcon,
        .EmploymentName = employment.Nickname,
        .EmploymentUID = Me._userEmplyomentUID,
        .ParticipantUID = Guid.NewGuid,
        .SprintUID = sprint.SprintUID,
        .Typ = SprintTeilnehmerTypen.Leiter
    }

            'Store
            _repository.Sprints.Add(sprint)
            ' Added to the unit of work and then to the bound collections, so the list shows the
            ' new items right away.
            _repository.SprintParticipants.Add(teil)

            'Update
            _sprints.Add(sprint)
            _participants.Add(teil)

            'Mark new 
            Me.SelectedSprint = sprint
            ' The sprint is selected before the participant, because selecting a sprint resets the
            ' participant list.
            Me.SelectedParticipant = teil

            'Set Focus to the new sprint (scroll list)
            RaiseEvent FocusSprint(Me)
            RaiseEvent FocusParticipant(Me)

            HasChanges = True
            OnSaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected sprint from the unit of work and the list, selects the first remaining
    ''' sprint (Nothing when the list is empty), refocuses and requests a save.
    ''' </summary>
    Public Sub RemoveSprint()
        If Me.IsSprintSelected Then
            _repository.Sprints.Remove(_selectedSprint)
            _sprints.Remove(_selectedSprint)

            Me.SelectedSprint = _sprints.FirstOrDefault

            RaiseEvent FocusSprint(Me)
            HasChanges = True
            OnSaveChanges()
        End If
    End Sub

    Public Event FocusParticipant(ByVal sender As Object)

    Public ReadOnly Property CanAddParticipant As Boolean
        Get
            ' Needs both a selected sprint and an employment picker.
            Return Me.IsSprintSelected AndAlso _selecteEmploymentCommand IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Opens the employment picker with the employments already in the sprint and adds each
    ''' returned employment as a Mitarbeiter of the selected sprint. One save request follows the
    ''' whole batch, and a Nothing or empty result changes nothing.
    ''' </summary>
    Public Sub AddParticipant()
        If CanAddParticipant Then
            'What employments are already added
            Dim existingEmployments = _participants.Select(Function(s) s.EmploymentUID).Distinct

            'Which ones are available
            Dim employments = _selecteEmploymentCommand.GetEmployments(existingEmployments, True, Nothing, Nothing)

            If employments IsNot Nothing AndAlso employments.Count > 0 Then


                For Each employment In employments
                    Dim empl = New SprintParticipant With {
                        .EmploymentName = employment.EmployeeName,
                        .EmploymentUID = employment.EmploymentUID,
                        .ParticipantUID = Guid.NewGuid,
                        .SprintUID = _selectedSprint.SprintUID,
                        .Typ = SprintTeilnehmerTypen.Mitarbeiter
                    }

                    'Store
                    _repository.SprintParticipants.Add(empl)
                    'Update
                    _participants.Add(empl)

                    ' Selecting inside the loop raises the selection notifications for each added
                    ' participant; only the last one stays selected.
                    Me.SelectedParticipant = empl
                Next

                RaiseEvent FocusParticipant(Me)
                HasChanges = True
                OnSaveChanges()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected participant from the unit of work and the list, selects the first
    ''' remaining one (Nothing when none remain), refocuses and requests a save.
    ''' </summary>
    Public Sub RemoveParticipant()
        If Me.IsParticipantSelected Then
            _repository.SprintParticipants.Delete(_selectedParticipant)
            _participants.Remove(_selectedParticipant)

            Me.SelectedParticipant = _participants.FirstOrDefault

            RaiseEvent FocusParticipant(Me)
            HasChanges = True
            OnSaveChanges()
        End If
    End Sub

#End Region

#Region "Symbol"

    Public ReadOnly Property CanSelectSymbol As Boolean
        Get
            Return IsSprintSelected AndAlso _selectSymbolCommand IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Stores the picked symbol's small image and UID on the selected sprint; a Nothing result
    ''' leaves the sprint unchanged.
    ''' </summary>
    Public Sub SelectSymbol()
        If CanSelectSymbol Then
            Dim symbol = _selectSymbolCommand.GetSymbol

            If symbol IsNot Nothing Then
                _selectedSprint.Symbol = symbol.SymbolSmall
                _selectedSprint.SymbolUID = symbol.SymbolUID
                ' The name is passed explicitly; otherwise CallerMemberName would send
                ' "SelectSymbol" and the bound Symbol would not refresh.
                OnSprintChanged(NameOf(Me.Symbol))
            End If
        End If
    End Sub

    Public Sub RemoveSymbol()
        If IsSprintSelected Then
            _selectedSprint.SymbolUID = Nothing
            _selectedSprint.Symbol = Nothing
            ' Passed explicitly for the same reason as in SelectSymbol.
            OnSprintChanged(NameOf(Symbol))
        End If
    End Sub

#End Region

#Region "Assignment"

    Public ReadOnly Property CanSelectAssignment As Boolean
        Get
            Return IsSprintSelected AndAlso _selectAssignmentCommand IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Copies the business and department names and UIDs of the picked assignment into the selected
    ''' sprint. OnSprintChanged handles the save and the BusinessName notification, and
    ''' DepartmentName is raised separately because one call notifies one name.
    ''' </summary>
    Public Sub SelectAssignment()
        If CanSelectAssignment Then
            Dim assignmentAdress = _selectAssignmentCommand.GetAssignment

            If assignmentAdress IsNot Nothing Then
                With _selectedSprint
                    .BusinessName = assignmentAdress.Business.Name
                    .BusinessUID = assignmentAdress.Business.BusinessUID

                    .DepartmentName = assignmentAdress.Department.Name
                    .DepartmentUID = assignmentAdress.Department.DepartmentUID

                    OnSprintChanged(NameOf(BusinessName))
                    OnPropertyChanged(NameOf(DepartmentName))

                End With
            End If
        End If
    End Sub

#End Region

#Region "Category"

    ''' <summary>
    ''' Asks for a category and group of the Sprint kinds: Item1 supplies the category and Item2 the
    ''' group. A single CategoryGroupName notification covers both because that property combines
    ''' them.
    ''' </summary>
    Public Sub SelectCategoryGroup()
        If IsSprintSelected AndAlso _selectCategoryGroupCommand IsNot Nothing Then
            Dim categoryGroup = _selectCategoryGroupCommand.GetCategoryAndGroup(KategorieTypen.Sprint, GruppeTypen.Sprint, False, False)

            If categoryGroup IsNot Nothing Then
                With _selectedSprint
                    .CategoryName = categoryGroup.Item1.Name
                    .CategoryUID = categoryGroup.Item1.CategoryUID

                    .GroupName = categoryGroup.Item2.Name
                    .GroupUID = categoryGroup.Item2.GroupUID

                    OnSprintChanged(NameOf(CategoryGroupName))
                End With
            End If
        End If
    End Sub

#End Region


#End Region

#Region "Filter Properties"

    Public Event FilterChanged As ITaskFilterViewModel.FilterChangedEventHandler Implements ITaskFilterViewModel.FilterChanged
    Public Event FocusedContentChanged As ITaskFilterViewModel.FocusedContentChangedEventHandler Implements ITaskFilterViewModel.FocusedContentChanged
    Public Event LinkChanged As ITaskFilterViewModel.LinkChangedEventHandler Implements ITaskFilterViewModel.LinkChanged
    Public Event HeaderTextChanged As ITaskFilterViewModel.HeaderTextChangedEventHandler Implements ITaskFilterViewModel.HeaderTextChanged
    ''' <summary>
    ''' Fixed tab-to-number table returned through AvailableTabLinks; the same dictionary instance
    ''' is returned each time.
    ''' </summary>
    Private _availableTabLinks As New Dictionary(Of TaskBoardTabs, Integer) From {
        {TaskBoardTabs.Notes, 3},
        {TaskBoardTabs.Documents, 8},
        {TaskBoardTabs.Meetings, 1},
        {TaskBoardTabs.TreeList, 4}
    }

    Private Sub OnFilterChanged()
        RaiseEvent FilterChanged(Me)
    End Sub

    Private Sub OnLinkChanged(linkId As Guid)
        RaiseEvent LinkChanged(Me, linkId)
    End Sub

    Private Sub SetSprintNameAsHeader()
        RaiseEvent HeaderTextChanged(Me, _selectedSprint?.Name)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no sprint is selected. Otherwise it returns a predicate matching tasks
    ''' whose SprintUID equals the selected sprint's, and tasks without a SprintUID never match. The
    ''' lambda reads _selectedSprint when it runs, so it follows later selection changes.
    ''' </summary>
    Public Function GetActiveFilter() As Func(Of Models.Solrotro.Tasks.BoardTask, Boolean) Implements ITaskFilterViewModel.GetActiveFilter
        If Not IsSprintSelected Then
            Return Nothing
        End If

        Return Function(s) (s.SprintUID.HasValue AndAlso s.SprintUID.Value = _selectedSprint.SprintUID)
    End Function

    ''' <summary>
    ''' Snapshot list of the loaded sprints' ids; an empty list when _sprints is Nothing.
    ''' </summary>
    Public Function GetItemIds() As IEnumerable(Of Guid) Implements ITaskFilterViewModel.GetItemIds

        If _sprints IsNot Nothing Then
            Return _sprints.Select(Function(x) x.SprintUID).ToList
        End If

        Return New List(Of Guid)
    End Function

    ''' <summary>
    ''' Unknown ids are ignored; a match is selected and FocusSprint is raised.
    ''' </summary>
    Public Sub SetSelectedContent(id As Guid) Implements ITaskFilterViewModel.SetSelectedContent
        Dim sprint = _sprints.FirstOrDefault(Function(s) s.SprintUID = id)

        If sprint IsNot Nothing Then
            Me.SelectedSprint = sprint
            RaiseEvent FocusSprint(Me)
        End If
    End Sub


    Public ReadOnly Property SelectedContentId As Guid? Implements ITaskFilterViewModel.SelectedContentId
        Get
            ' Nothing when no sprint is selected.
            Return Me.SelectedSprint?.SprintUID
        End Get
    End Property


    Public ReadOnly Property AvailableTabLinks As Dictionary(Of TaskBoardTabs, Integer) Implements ITaskFilterViewModel.AvailableTabLinks
        Get
            Return _availableTabLinks
        End Get
    End Property



#End Region


#Region "Load data async"

    ''' <summary>
    ''' Lade offene Sprints
    ''' </summary>
    ''' <returns></returns>
    Public Async Function LoadSprintsAsync() As Task

        ' Loads the user's sprints relative to today on a background task and ranks them by
        ' GetEnumSort of their state. The Sprints setter then resets the selection. On an
        ' exception the handler gets the loading error and the previous list stays.
        Try
            Me.IsBusy = True

            Dim sprints = Await Task.Factory.StartNew(Function()

                                                          ' OrderBy is stable, so sprints with the same state
                                                          ' keep the repository order. It is deferred and is
                                                          ' evaluated when the ObservableCollection copies it.
                                                          Return _repository.Sprints.GetEmploymentSprints(_userEmplyomentUID, Date.Today).OrderBy(Function(s) Me.GetEnumSort(s.State))

                                                      End Function)

            Me.Sprints = New ObservableCollection(Of Sprint)(sprints)

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSprints, ex, NameOf(LoadSprintsAsync))
        Finally
            Me.IsBusy = False
        End Try
    End Function

#End Region

#Region "Reload"

    ''' <summary>
    ''' Requires a selected sprint, since its id is read first. After the reload, the sprint with
    ''' that id is selected again, or Nothing if it is gone; the Sprints setter selects the first
    ''' sprint in between.
    ''' </summary>
    Public Async Function ReloadSprintsAsync() As Task
        Dim sprintId = Me._selectedSprint.SprintUID

        Await LoadSprintsAsync()

        'Update selection
        Me.SelectedSprint = Me._sprints.FirstOrDefault(Function(s) s.SprintUID = sprintId)

        RaiseEvent FocusSprint(Me)
    End Function

#End Region


#Region "Helper"


    ''' <summary>
    ''' Ranks states for the list order: Entwurf, Gestartet, Angehalten, Fertig, Storniert; any
    ''' other value sorts last with 99.
    ''' </summary>
    Private Function GetEnumSort(state As SprintStatuswerte) As Integer

        Select Case state
            Case SprintStatuswerte.Entwurf
                Return 0
            Case SprintStatuswerte.Gestartet
                Return 1
            Case SprintStatuswerte.Angehalten
                Return 2
            Case SprintStatuswerte.Fertig
                Return 3
            Case SprintStatuswerte.Storniert
                Return 4
            Case Else
                Return 99
        End Select
    End Function

    ''' <summary>
    ''' Läd die Abwesenheiten der Ressourcen und speichert die Ergebnisse in _absences
    ''' </summary>
    ''' <param name="sprints"></param>
    ''' <returns></returns>
    Private Async Function LoadAbsenceRanges(sprints As IEnumerable(Of Sprint)) As Task
        Dim absences = Await Task.Factory.StartNew(Function()
                                                       ' The window runs from the earliest
                                                       ' actual-or-planned start to the latest
                                                       ' actual-or-planned end; Min and Max skip Nothing.
                                                       ' Example: sprints planned day 3 to day 7 and day 10
                                                       ' to day 14 give day 3 to day 14. If no date exists,
                                                       ' the window falls back to today minus 30 through
                                                       ' today plus 30.
                                                       Dim startDat = If(sprints.Min(Function(s) If(s.StartDate, s.PlannedStart)), Date.Today.AddDays(-30))
                                                       Dim endDat = If(sprints.Max(Function(s) If(s.EndDate, s.PlannedEnd)), Date.Today.AddDays(30))

                                                       ' Distinct employments of all participants across
                                                       ' the loaded sprints; their absences are loaded with
                                                       ' status Alle.
                                                       Dim particia = _repository.SprintParticipants.GetParticipants(_sprints.Select(Function(s) s.SprintUID)).Select(Function(s) s.EmploymentUID).Distinct

                                                       Dim abse = _repository.Absences.GetAbsences(particia, startDat, endDat, New FehlzeitenStatus() {FehlzeitenStatus.Alle}, Nothing)

                                                       Return CombineAbsences(abse).ToList
                                                   End Function)

        _absences = absences
        OnPropertyChanged(NameOf(Absences))
    End Function


    ''' <summary>
    ''' Orders absences by day, groups them per employment, and for each absence not yet used builds
    ''' a range from that employment's unused absences. The used ids are recorded so each absence
    ''' ends up in one range only. Example: days 1, 2, 3 and 5 with the same reason give the ranges
    ''' 1–3 and 5–5.
    ''' </summary>
    Private Function CombineAbsences(absences As IEnumerable(Of Absence)) As IEnumerable(Of AbsenceRange)

        Dim result As New List(Of AbsenceRange)
        Dim handledIds As New List(Of Guid)

        For Each employment In absences.OrderBy(Function(s) s.Day).GroupBy(Function(s) s.EmploymentUID)

            For Each absence In employment

                If Not handledIds.Contains(absence.AbsenceUID) Then
                    Dim tupel = GetAbsenceRange(absence, employment.Where(Function(s) Not handledIds.Contains(s.AbsenceUID)))

                    handledIds.AddRange(tupel.Item2)
                    result.Add(tupel.Item1)
                End If
            Next
        Next

        Return result
    End Function


    ''' <summary>
    ''' Starts a one-day range at the given absence and keeps looking for an absence on the next
    ''' calendar day with the same reason and employment, extending EndDate each time. Example: days
    ''' 1 and 2 with reason A, then day 3 with reason B, stop the range at day 2. It returns the
    ''' range and the ids it used.
    ''' </summary>
    Private Function GetAbsenceRange(absence As Absence, absences As IEnumerable(Of Absence)) As Tuple(Of AbsenceRange, List(Of Guid))
        Dim startAbsence As New AbsenceRange With {.StartDate = absence.Day, .EndDate = absence.Day}
        startAbsence.InsertFromAbsence(absence)

        'Merke schon behandelet Elemente
        Dim historyGuids = New List(Of Guid)
        historyGuids.Add(absence.AbsenceUID)

        Do
            ' Comparing .Date values means times of day do not break a run of consecutive days.
            Dim nextAbsence = absences.FirstOrDefault(Function(s) s.Day.Date = absence.Day.AddDays(1).Date AndAlso s.ReasonUID = absence.ReasonUID AndAlso s.EmploymentUID = absence.EmploymentUID)

            If nextAbsence Is Nothing Then
                Exit Do
            End If

            'Erweitere absenceRange
            startAbsence.EndDate = nextAbsence.Day
            absence = nextAbsence
            'Merke ID als behandelt
            historyGuids.Add(nextAbsence.AbsenceUID)
        Loop
        Return Tuple.Create(startAbsence, historyGuids)
    End Function

    ''' <summary>
    ''' Builds the rows: a vacations parent row with a new id, one child row per distinct
    ''' participant employment, and a final row with SprintResourceID. Example: employment A in two
    ''' sprints and B in one give the rows Vacations, A, B, Sprints.
    ''' </summary>
    Private Sub LoadResources(participants As IEnumerable(Of SprintParticipant))
        Dim resources As New List(Of Resource)

        Dim parentId = Guid.NewGuid

        'Add Vacation 'Ferien' row
        resources.Add(New Resource With {.ResourceId = parentId, .Name = _localizationService?.Vacations})

        'Add permnent employee
        For Each participant In participants

            ' The check against the ResourceIds already added keeps an employment in several
            ' sprints to a single row, named by its first occurrence.
            If Not resources.Select(Function(s) s.ResourceId).Contains(participant.EmploymentUID) Then
                resources.Add(New Resource With {.Name = participant.EmploymentName, .ParentId = parentId, .ResourceId = participant.EmploymentUID})
            End If


        Next

        'Add: Erstelle einen Container für die Sprintspaltenzelle und einen Container für die 'Lastischen Sprints'
        resources.Add(New Resource With {.Name = "Sprints", .ResourceId = Me._sprintResourceID})

        'Add Sprints Row and Cell element
        _resources = resources
        OnPropertyChanged(NameOf(Resources))
    End Sub


#End Region

    ''' <summary>
    ''' Optional select commands from the constructor; each feature that needs one is disabled or
    ''' skipped while it is Nothing.
    ''' </summary>
    Private _selecteEmploymentCommand As ISelectEmploymentCommand
    Private _selectSymbolCommand As ISelectSymbolCommand
    Private _selectAssignmentCommand As ISelectAssignmentCommand
    Private _selectCategoryGroupCommand As ISelectCategoryGroupCommand

End Class
End Namespace
