' Provides an ISelectTeamCommand through one getter for callers that need one.
Namespace Organization.Commands
Public Interface ISelectTeamCommandComponent

    Function GetSelectTeamCommand() As ISelectTeamCommand

End Interface
End Namespace
