' Declares the data-access contracts for terminals, team members, teams and users, each staging
' edits with Add, Delete and MarkAsChanged. IOrganizationUnitOfWork hands out the terminals
' repository and owns the ClearChanges and SaveChanges calls for it.
Namespace Organization
    Public Interface IOrganizationUnitOfWork
        ReadOnly Property Terminals As ITerminalsRepository

        Sub ClearChanges()
        Sub SaveChanges()
    End Interface

    Public Interface ITeamMemberRepository
        Sub Add(member As TeamMember)
        Sub Delete(member As TeamMember)
        Sub MarkAsChanged(member As TeamMember)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetTeamMembers(teamId As Guid) As IList(Of TeamMember)
    End Interface

    ''' <summary>
    ''' Unlike the other repositories here, declares neither ClearChanges nor SaveChanges.
    ''' </summary>
    Public Interface ITeamsRepository
        Sub Add(team As Team)
        Sub Delete(team As Team)
        Sub MarkAsChanged(team As Team)

        Function GetTeam(teamId As Guid) As Team
        Function GetTeams(ids As IEnumerable(Of Guid)) As IEnumerable(Of Team)
        Function GetEmploymentTeams(employmentID As Guid) As IEnumerable(Of Team)
        Function GetEmploymentVacationTeams(employmentId As Guid) As IEnumerable(Of Team)
    End Interface

    ''' <summary>
    ''' Declares ClearChanges but no SaveChanges, so terminal edits reached through
    ''' IOrganizationUnitOfWork are saved by the unit of work's SaveChanges.
    ''' </summary>
    Public Interface ITerminalsRepository
        Sub Add(terminal As Terminal)
        Sub Delete(terminal As Terminal)
        Sub MarkAsChanged(terminal As Terminal)
        Sub ClearChanges()

        Function GetAllNotDeleted() As IList(Of Terminal)
    End Interface

    Public Interface IUsersRepository
        Sub Add(user As User)
        Sub Delete(user As User)
        Sub MarkAsChanged(user As User)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetUser(id As Guid) As User
    End Interface
End Namespace
