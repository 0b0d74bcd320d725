' Loads the sprints a user can be assigned to, lets the UI narrow them by sprint state and by a
' second employment, and shows the sprint the user is assigned to now. InitializeAsync must run
' first and calls three loaders in a fixed order: sprints, then employments taken from those
' sprints' participants, then the current sprint. After that, changing SelectedEmployment or
' FilterOnEmployment reloads the sprint list on its own. A version counter makes sure only the
' newest sprint load writes its result and clears IsBusy.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports Models.Common
Imports Models.Solrotro
Imports Models.Feeds
Imports Models.TaskManagement
Imports HumanResourcesEnums
Imports ViewModels.Services
Imports Employment = Models.Feeds.Employment

Namespace Solrotro
    Partial Public Class SelectSprintViewModel
        Inherits ViewModelBase

        Private _repository As ISolrotroUnitOfWork
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService
        Private _userEmploymentId As Guid
        Private _sprintStates As New List(Of FilterData(Of SprintStatuswerte))
        Private _employments As List(Of Employment)
        Private _selectedEmployment As Employment
        Private _filterOnEmployment As Boolean
        ''' <summary>
        ''' Fixed at construction; both LoadCurrentAssignedSprint and CheckEmploymentCanEditSprint
        ''' read the sprint through this id.
        ''' </summary>
        Private _currentAssignedSprintId As Guid?
        Private _currentAssignedSprint As Sprint
        Private _sprints As List(Of Sprint)
        Private _selectedSprint As Sprint
        ''' <summary>
        ''' Goes up by one on each LoadSprints call, so a slower, older call can see that its result
        ''' is out of date.
        ''' </summary>
        Private _loadSprintsVersion As Integer

        Public Sub New(repository As ISolrotroUnitOfWork, userEmploymentId As Guid, currentAssignedSprintId As Guid?, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing, Optional enumNamesService As IEnumNamesService = Nothing)

            ' Only the repository is required; every other service is used through ?. and may be
            ' Nothing.
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

            _repository = repository
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _userEmploymentId = userEmploymentId
            _currentAssignedSprintId = currentAssignedSprintId

            Dim validStates = {SprintStatuswerte.Geplant, SprintStatuswerte.Gestartet, SprintStatuswerte.Geschlossen}

            ' A display name comes from enumNamesService when one is given and otherwise from the
            ' enum's ToString. The predicate is true only for Geplant, Gestartet and Geschlossen.
            _sprintStates = FilterData(Of SprintStatuswerte).CreateList(Function(s) If(enumNamesService?.GetName(s), s.ToString()), Function(s)
                                                                                                                    Return validStates.Contains(s)
                                                                                                                End Function)

        End Sub

#Region "Properties"

        Public ReadOnly Property SprintStates As IReadOnlyCollection(Of FilterData(Of SprintStatuswerte))
            Get
                Return _sprintStates
            End Get
        End Property

        Public Property Employments As List(Of Employment)
            Get
                Return _employments
            End Get
            Set(value As List(Of Employment))
                If Not Equals(_employments, value) Then
                    _employments = value
                    OnPropertyChanged(NameOf(Employments))
                End If
            End Set
        End Property

        Public Property SelectedEmployment As Employment
            Get
                Return _selectedEmployment
            End Get
            Set(value As Employment)
                If Not Equals(_selectedEmployment, value) Then
                    _selectedEmployment = value
                    OnPropertyChanged(NameOf(SelectedEmployment))
                    OnPropertyChanged(NameOf(IsEmploymentSelected))

                    ' Reloads the sprints because the employment filter in LoadSprints uses this
                    ' selection.
                    TryLoadSprints()
                End If
            End Set
        End Property


        Public ReadOnly Property IsEmploymentSelected As Boolean
            Get
                Return _selectedEmployment IsNot Nothing
            End Get
        End Property

        Public Property FilterOnEmployment As Boolean
            Get
                Return _filterOnEmployment
            End Get
            Set(value As Boolean)
                If _filterOnEmployment <> value Then
                    _filterOnEmployment = value
                    OnPropertyChanged(NameOf(FilterOnEmployment))

                    ' Reloads at once, so turning the filter on with an employment selected adds
                    ' that employment's sprints.
                    TryLoadSprints()
                End If
            End Set
        End Property

        Public Property CurrentAssingnedSprint As Sprint
            Get
                Return _currentAssignedSprint
            End Get
            Set(value As Sprint)
                If Not Equals(_currentAssignedSprint, value) Then
                    _currentAssignedSprint = value
                    OnPropertyChanged(NameOf(CurrentAssingnedSprint))
                    OnPropertyChanged(NameOf(CurrentAssignedSprintName))
                End If
            End Set
        End Property

        Public ReadOnly Property CurrentAssignedSprintName As String
            Get
                ' Falls back to the localized "not assigned" text. It is Nothing when there is
                ' neither a sprint nor a localization service.
                Return If(_currentAssignedSprint?.Name, _localizationService?.NotAssigned)
            End Get
        End Property


        Public Property Sprints As List(Of Sprint)
            Get
                Return _sprints
            End Get
            Set(value As List(Of Sprint))
                If Not Equals(_sprints, value) Then
                    _sprints = value
                    OnPropertyChanged(NameOf(Sprints))
                End If
            End Set
        End Property

        Public Property SelectedSprint As Sprint
            Get
                Return _selectedSprint
            End Get
            Set(value As Sprint)
                If Not Equals(_selectedSprint, value) Then
                    _selectedSprint = value
                    OnPropertyChanged(NameOf(SelectedSprint))
                    OnPropertyChanged(NameOf(IsSprintSelected))
                    OnPropertyChanged(NameOf(SelectedSprintName))
                End If
            End Set
        End Property


        Public ReadOnly Property IsSprintSelected As Boolean
            Get
                Return _selectedSprint IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SelectedSprintName As String
            Get
                ' Uses the same fallback as CurrentAssignedSprintName.
                Return If(_selectedSprint?.Name, _localizationService?.NotAssigned)
            End Get
        End Property


#End Region

        ''' <summary>
        ''' The order matters: LoadEmployments reads _sprints, which LoadSprints fills. If the
        ''' sprint load fails, _sprints stays Nothing, and LoadEmployments throws and reports the
        ''' error through its own handler.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            Await LoadSprints()
            Await LoadEmployments()
            Await LoadCurrentAssignedSprint()
        End Function

        ''' <summary>
        ''' Async Sub lets property setters start a reload without waiting for it. LoadSprints
        ''' catches its own exceptions, so none escape this fire-and-forget call.
        ''' </summary>
        Private Async Sub TryLoadSprints()
            Await LoadSprints()
        End Sub

        Public Async Function LoadSprints() As Task
            _loadSprintsVersion += 1
            ' Example: call A takes version 1, then call B takes version 2. If A finishes last, 1
            ' <> 2, so A's list is thrown away and IsBusy stays True until B is done.
            Dim version = _loadSprintsVersion
            Try
                IsBusy = True

                Dim employmentIds As IEnumerable(Of Guid)

                ' With the filter on and an employment picked, sprints of both the user and that
                ' employment are loaded. Otherwise only the user's sprints are loaded.
                If _filterOnEmployment AndAlso IsEmploymentSelected Then
                    employmentIds = {_userEmploymentId, _selectedEmployment.EmploymentUID}
                Else
                    employmentIds = {_userEmploymentId}
                End If

                ' A lazy LINQ query, so the IsSelected flags are read when the repository
                ' enumerates it, not here.
                Dim states = _sprintStates.Where(Function(s) s.IsSelected).Select(Function(s) s.Value)


                Dim loadedSprints = New List(Of Sprint)

                ' A "none" entry with Guid.Empty is put first and never sorted, so the user can
                ' pick no sprint. Without a localization service its name is "Keiner".
                loadedSprints.Add(New Sprint() With {.Name = If(_localizationService?.None, "Keiner"), .SprintUID = Guid.Empty, .Priority = SprintPrioritäten.Keine, .State = SprintStatuswerte.Geplant})

                loadedSprints.AddRange(Await Task.Run(Function()
                                                          ' Sprints are sorted by actual StartDate, or by
                                                          ' PlannedStart when there is no start date, and then
                                                          ' by Priority.
                                                          Return _repository.Sprints.GetEmploymentSprints(employmentIds, DateTime.Today, states) _
                                                                 .OrderBy(Function(s) If(s.StartDate, s.PlannedStart)).
                                                                 ThenBy(Function(s) s.Priority)
                                                      End Function))

                ' Only the newest call may replace Sprints; older results are dropped without a
                ' word.
                If version = _loadSprintsVersion Then Sprints = loadedSprints

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSprints, ex, NameOf(LoadSprints))
            Finally
                If version = _loadSprintsVersion Then IsBusy = False
            End Try

        End Function

        ''' <summary>
        ''' Builds the list of other employments from the participants of the loaded sprints,
        ''' including the Guid.Empty "none" entry. The user's own employment is removed, and
        ''' duplicates are removed with Distinct.
        ''' </summary>
        Private Async Function LoadEmployments() As Task

            Try

                IsBusy = True

                Dim sprintIds = _sprints.Select(Function(s) s.SprintUID)
                Dim participants = Await Task.Factory.StartNew(Function() _repository.SprintParticipants.GetParticipants(sprintIds))
                Dim employmentIds = participants.Select(Function(p) p.EmploymentUID).Where(Function(s) s <> _userEmploymentId).Distinct()
                Employments = Await Task.Factory.StartNew(Of List(Of Employment))(Function() _repository.Employments.GetItems(employmentIds).ToList)


            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingEmployees, ex, NameOf(LoadEmployments))
            Finally
                ' IsBusy is cleared here with no version check, so this can clear the flag while a
                ' LoadSprints call is still running.
                IsBusy = False
            End Try
        End Function

        Private Async Function LoadCurrentAssignedSprint() As Task
            Try
                IsBusy = True


                ' With no assigned id, CurrentAssingnedSprint stays Nothing and the UI shows the
                ' "not assigned" fallback text.
                If _currentAssignedSprintId.HasValue Then
                    CurrentAssingnedSprint = Await Task.Factory.StartNew(Of Sprint)(Function() _repository.Sprints.GetSprint(_currentAssignedSprintId.Value))
                End If


            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSprints, ex, NameOf(LoadCurrentAssignedSprint))
            Finally
                IsBusy = False
            End Try
        End Function

        ''' <summary>
        ''' Returns (True, empty string) when no sprint is assigned. Otherwise it reads the sprint
        ''' again and asks the repository whether the user may access it, and returns that answer
        ''' with the sprint's name. The name is Nothing when the sprint is not found. Unlike the
        ''' loaders, this method has no Try block, so repository errors reach the caller.
        ''' </summary>
        Public Async Function CheckEmploymentCanEditSprint() As Task(Of Tuple(Of Boolean, String))
            If Not _currentAssignedSprintId.HasValue Then Return New Tuple(Of Boolean, String)(True, String.Empty)

            Dim currentSprint = Await Task.Factory.StartNew(Of Sprint)(Function() _repository.Sprints.GetSprint(_currentAssignedSprintId.Value))

            Dim isOwner = Await Task.Factory.StartNew(Of Boolean)(Function() _repository.Sprints.ParticpantCanAccessSprint(_userEmploymentId, _currentAssignedSprintId.Value))

            Return New Tuple(Of Boolean, String)(isOwner, currentSprint?.Name)
        End Function


    End Class
End Namespace
