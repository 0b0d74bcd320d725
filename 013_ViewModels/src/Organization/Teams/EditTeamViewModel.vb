Imports Models.Organization
Imports Models.Solrotro
Imports ViewModels.Services

Namespace Organization.Teams
    ''' <summary>
    ''' The members of the selected team. A member added for a team is handed to the repository
    ''' and shown while that team is selected; the save is passed on to the listeners.
    ''' </summary>
    Public Class EditTeamViewModel
        Inherits LinkedItemsViewModel(Of TeamMember)

        Private ReadOnly _repository As ISolrotroUnitOfWork
        Private _team As Team

        Public Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
            _repository = repository
            SetServices(services)
        End Sub

        Public Function InitializeAsync() As Task
            Return LoadMetadataAsync()
        End Function

        Public Async Sub HandleSelectedTeamChanged(team As Team)
            _team = team
            Await LoadItemsAsync(Function() If(team Is Nothing, New TeamMember() {}, _repository.TeamMembers.GetTeamMembers(team.TeamUID).OrderBy(Function(m) m.SortId).ThenBy(Function(m) m.EmploymentName)),
                                 Function(s) s.ErrorLoadingData)
        End Sub

        Public Sub AddMember(member As TeamMember)
            _repository.TeamMembers.Add(member)
            If _team IsNot Nothing AndAlso member.TeamId = _team.TeamUID Then Items.Add(member)
            HasChanges = True
            OnSaveChanges()
        End Sub

    End Class
End Namespace
