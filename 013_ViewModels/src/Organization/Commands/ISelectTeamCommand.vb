' Declares selecting a single Team or several Teams. Each has an overload without arguments and an
' overload that takes a sequence of business Guids.
Imports Models.Organization

Namespace Organization.Commands
Public Interface ISelectTeamCommand

    Function GetTeam() As Team
    Function GetTeam(ByVal businesses As IEnumerable(Of Guid)) As Team

    Function GetTeams() As IEnumerable(Of Team)
    Function GetTeams(ByVal businesses As IEnumerable(Of Guid)) As IEnumerable(Of Team)

End Interface
End Namespace
