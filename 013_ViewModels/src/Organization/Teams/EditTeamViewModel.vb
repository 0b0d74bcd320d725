Imports System.Collections.ObjectModel
Imports Models.Organization
Imports Models.Solrotro
Imports ViewModels.Services

Namespace Organization.Teams
    ''' <summary>
    ''' The detail of the team selected on the teams page: the team and its members. Members added
    ''' here are marked in the repository and saved through the page.
    ''' </summary>
    Public Class EditTeamViewModel
        Inherits AutoSaveViewModelBase

        Private ReadOnly _repository As ISolrotroUnitOfWork

        Public Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
            _repository = ArgumentNull(repository)
            SetServices(services)
        End Sub

        Private _team As Team
        Public ReadOnly Property Team As Team
            Get
                Return _team
            End Get
        End Property

        Private _members As New ObservableCollection(Of TeamMember)
        Public ReadOnly Property Members As ObservableCollection(Of TeamMember)
            Get
                Return _members
            End Get
        End Property

        ''' <summary>
        ''' Starts without a team, so the page's first selection loads the members.
        ''' </summary>
        Public Function InitializeAsync() As Task
            ShowTeam(Nothing, New TeamMember() {})
            Return Task.CompletedTask
        End Function

        ''' <summary>
        ''' Shows the team and its members, by sort prefix, sort id and name.
        ''' </summary>
        Public Async Sub HandleSelectedTeamChanged(team As Team)
            Try
                BusyOperations += 1
                Dim members As IList(Of TeamMember) = New TeamMember() {}
                If team IsNot Nothing Then members = Await Task.Factory.StartNew(Function() _repository.TeamMembers.GetTeamMembers(team.TeamUID))
                ShowTeam(team, members.OrderBy(Function(x) x.SortPrefix).ThenBy(Function(x) x.SortId).ThenBy(Function(x) x.EmploymentName))
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Sub

        ''' <summary>
        ''' Adds the member to its team and saves; it is listed when its team is the one shown.
        ''' </summary>
        Public Sub AddMember(member As TeamMember)
            _repository.TeamMembers.Add(member)
            If _team IsNot Nothing AndAlso member.TeamId = _team.TeamUID Then _members.Add(member)
            HasChanges = True
            OnSaveChanges()
        End Sub

        Private Sub ShowTeam(team As Team, members As IEnumerable(Of TeamMember))
            _team = team
            _members = New ObservableCollection(Of TeamMember)(members)
            OnPropertyChanged(NameOf(Team))
            OnPropertyChanged(NameOf(Members))
        End Sub
    End Class
End Namespace
