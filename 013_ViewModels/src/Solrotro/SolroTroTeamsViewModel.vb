' Lists the teams of one employment and acts as a task-board filter source: selecting a team
' raises focus, link and header events and hands the team to a detail editor. InitializeAsync
' loads the teams on a background task, and assigning Teams raises FilterChanged and selects the
' first team. AddTeam and DeleteTeam change the unit of work and the local collection together,
' then set HasChanges and call OnSaveChanges. Selecting a team and InitializeAsync call Detail
' without a null check, so both need a view-model factory passed to the constructor.
Imports System.Collections.ObjectModel
Imports BaseViewModels
Imports Models.Organization
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports ViewModels.Organization.Teams
Imports ViewModels.Services
Imports ViewModels.Solrotro.Tasks

Namespace Solrotro
    Public Class SolroTroTeamsViewModel
        Inherits AutoSaveViewModelBase
        Implements ITaskFilterViewModel

#Region "Fields"
        ''' <summary>
        ''' Editor for the selected team, taken from the factory; stays Nothing when no factory is
        ''' passed.
        ''' </summary>
        Private _Detail As EditTeamViewModel

        Private _repository As ISolrotroUnitOfWork
        Private _services As IServicesFactory
        ''' <summary>
        ''' Employment whose teams GetTeams loads.
        ''' </summary>
        Private _userEmploymentUID As Guid

#End Region

#Region "Properties"
        Public ReadOnly Property Detail As EditTeamViewModel
            Get
                Return _Detail
            End Get
        End Property

        ''' <summary>
        ''' Only repository is required; the null-conditional calls in GetNewTeam allow services to
        ''' be Nothing.
        ''' </summary>
        Public Sub New(repository As ISolrotroUnitOfWork,
                       employmentUID As Guid,
                       Optional services As IServicesFactory = Nothing,
                       Optional viewmodelsFactory As ISolrotroViewModelsFactory = Nothing)
            If IsNothing(repository) Then
                Throw New ArgumentNullException(NameOf(repository))
            End If

            _repository = repository
            _userEmploymentUID = employmentUID
            _services = services
            _Detail = viewmodelsFactory?.GetEditTeamViewModel

            ' Registers this instance with the editor, skipped when there is no editor.
            Detail?.AddListener(Me)
        End Sub

        Private _teams As New ObservableCollection(Of Team)
        Public Property Teams As ObservableCollection(Of Team)
            Get
                Return _teams
            End Get
            Set
                ' Object.Equals compares the collection instances, so assigning the same instance
                ' again raises nothing; after a real change the filter event comes first, then the
                ' first team is selected, or Nothing if the collection is empty.
                If Not Object.Equals(_teams, Value) Then
                    _teams = Value
                    Call OnPropertyChanged(NameOf(Teams))

                    ' update the filter of the parent viewmodel
                    Call OnFilterChanged()

                    ' In case this collection is reloaded while a type is selected select the first one
                    SelectedTeam = Value.FirstOrDefault()
                End If
            End Set
        End Property

        Private _selectedTeam As Team
        Public Property SelectedTeam As Team
            Get
                Return _selectedTeam
            End Get
            Set(value As Team)
                ' Clearing the selection raises only PropertyChanged and the header event; the
                ' four notifications below fire in this order only for a non-null team.
                If Not Object.Equals(_selectedTeam, value) Then
                    _selectedTeam = value
                    Call OnPropertyChanged(NameOf(SelectedTeam))

                    If Not value Is Nothing Then
                        RaiseEvent FocusedContentChanged(Me, value.TeamUID)
                        Call OnLinkChanged(value.TeamUID)
                        Call Detail.HandleSelectedTeamChanged(value)
                        RaiseEvent FocusTeam(Me)
                    End If

                    ' Runs for Nothing too, sending a Nothing header text.
                    Call SetTeamNameHeader()
                End If
            End Set
        End Property
        Public ReadOnly Property IsTeamSelected As Boolean
            Get
                Return Not IsNothing(_selectedTeam)
            End Get
        End Property

        Public Event FocusTeam(sender As Object)

#Region "API"

        Private Function GetTeams() As IEnumerable(Of Team)
            ' Sorts by SortId, then Name: (1,"B"), (1,"A"), (0,"C") become C, A, B.
            Return _repository.Teams.GetEmploymentTeams(_userEmploymentUID).OrderBy(Function(s) s.SortId).ThenBy(Function(s) s.Name)
        End Function

        ''' <summary>
        ''' The new team goes into the repository and the visible list before saving, and is
        ''' selected last, so the editor receives it after any new member has been added.
        ''' </summary>
        Public Sub AddTeam()
            Dim newTeam = GetNewTeam()

            Call _repository.Teams.Add(newTeam.NewTeam)

            Call _teams.Add(newTeam.NewTeam)

            If Not IsNothing(newTeam.NewMember) Then
                Call Detail.AddMember(newTeam.NewMember)
            End If

            HasChanges = True
            Call OnSaveChanges()

            SelectedTeam = newTeam.NewTeam
        End Sub
        ''' <summary>
        ''' Builds a placeholder team with an empty business id, -1 colours and localized names,
        ''' which stay Nothing without services; a member is created only when the environment
        ''' supplies employment data, and it is linked through TeamId.
        ''' </summary>
        Private Function GetNewTeam() As (NewTeam As Team, NewMember As TeamMember)
            Dim team = New Team With {
                    .BusinessUID = Guid.Empty,
                    .BusinessColor = -1,
                    .BusinessShortname = _services?.GetLocalizationService?.None,
                    .Color = -1,
                    .Name = _services?.GetLocalizationService?.NewTeam,
                    .TeamUID = Guid.NewGuid
                }

            Dim activeEmployment = _services?.GetEnvironmentProvider()?.GetUserEmploymentData

            Dim newMember As TeamMember = Nothing
            If Not IsNothing(activeEmployment) Then
                newMember = New TeamMember With {
                        .EmploymentIcon = activeEmployment.EmployeeFoto,
                        .EmploymentId = activeEmployment.EmploymentUID,
                        .EmploymentName = activeEmployment.EmployeeName,
                        .TeamId = team.TeamUID
                    }
            End If

            Return (team, newMember)
        End Function

        ''' <summary>
        ''' Does nothing without a selection; afterwards the first remaining team is selected, or
        ''' Nothing when the list is empty.
        ''' </summary>
        Public Sub DeleteTeam()
            If IsTeamSelected Then
                Call _repository.Teams.Delete(_selectedTeam)
                Call _teams.Remove(_selectedTeam)

                HasChanges = True
                Call OnSaveChanges()

                SelectedTeam = _teams.FirstOrDefault
            End If
        End Sub

#End Region

#End Region


#Region "ITaskFilterViewModel"
        Public Event FocusedContentChanged As ITaskFilterViewModel.FocusedContentChangedEventHandler Implements ITaskFilterViewModel.FocusedContentChanged
        Public Event FilterChanged As ITaskFilterViewModel.FilterChangedEventHandler Implements ITaskFilterViewModel.FilterChanged
        Public Event LinkChanged As ITaskFilterViewModel.LinkChangedEventHandler Implements ITaskFilterViewModel.LinkChanged
        Public Event HeaderTextChanged As ITaskFilterViewModel.HeaderTextChangedEventHandler Implements ITaskFilterViewModel.HeaderTextChanged

        Private Sub OnFilterChanged()
            RaiseEvent FilterChanged(Me)
        End Sub

        Private Sub OnLinkChanged(linkId As Guid)
            RaiseEvent LinkChanged(Me, linkId)
        End Sub

        Private Sub SetTeamNameHeader()
            RaiseEvent HeaderTextChanged(Me, _selectedTeam?.Name)
        End Sub

        ''' <summary>
        ''' Fixed per-tab values; the property returns this same instance, so changes a caller makes
        ''' to it affect this view model.
        ''' </summary>
        Private _availableTabLinks As New Dictionary(Of TaskBoardTabs, Integer) From {
                {TaskBoardTabs.Notes, 62},
                {TaskBoardTabs.Documents, 9},
                {TaskBoardTabs.TreeList, 5},
                {TaskBoardTabs.ContentData, 0},
                {TaskBoardTabs.Bookings, 2}
            }
        Public ReadOnly Property AvailableTabLinks As Dictionary(Of TaskBoardTabs, Integer) Implements ITaskFilterViewModel.AvailableTabLinks
            Get
                Return _availableTabLinks
            End Get
        End Property

        Public ReadOnly Property SelectedContentId As Guid? Implements ITaskFilterViewModel.SelectedContentId
            Get
                ' Nothing when no team is selected.
                Return _selectedTeam?.TeamUID
            End Get
        End Property

        ''' <summary>
        ''' Ids not found in the current list are ignored and the selection is kept.
        ''' </summary>
        Sub SetSelectedContent(id As Guid) Implements ITaskFilterViewModel.SetSelectedContent
            Dim NotesItemToSelect = _teams.FirstOrDefault(Function(s) s.TeamUID = id)
            If Not IsNothing(NotesItemToSelect) Then
                SelectedTeam = NotesItemToSelect
            End If
        End Sub

        Public Function GetActiveFilter() As Func(Of BoardTask, Boolean) Implements ITaskFilterViewModel.GetActiveFilter
            ' Nothing here means that no team filter applies.
            If Not IsTeamSelected Then
                Return Nothing
            End If

            ' The lambda reads _selectedTeam each time it runs, so it follows later selection
            ' changes; tasks without a TeamUID never match.
            Return Function(s) s.TeamUID.HasValue AndAlso s.TeamUID.Value = _selectedTeam.TeamUID
        End Function

        Public Function GetItemIds() As IEnumerable(Of Guid) Implements ITaskFilterViewModel.GetItemIds
            If Not IsNothing(_teams) Then
                ' ToList returns a snapshot that later edits of _teams do not change.
                Return _teams.Select(Function(s) s.TeamUID).ToList
            End If

            Return New List(Of Guid)
        End Function

#End Region

        Public Async Function InitializeAsync() As Task
            ' The editor is initialized first, because assigning Teams selects a team, which calls
            ' Detail.HandleSelectedTeamChanged.
            Await Detail.InitializeAsync
            ' GetTeams runs on a task from Task.Factory.StartNew, and the setter runs after the
            ' await.
            Teams = New ObservableCollection(Of Team)(Await Task.Factory.StartNew(Function() GetTeams))
            ' Raised even when no team was loaded.
            RaiseEvent FocusTeam(Me)
        End Function

    End Class
End Namespace
