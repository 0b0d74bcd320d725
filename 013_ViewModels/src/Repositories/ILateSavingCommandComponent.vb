' Provides an ILateSavingCommand through one getter for callers that need one.
Namespace Repositories
Public Interface ILateSavingCommandComponent

    Function GetLateSavingCommand() As ILateSavingCommand

End Interface
End Namespace
