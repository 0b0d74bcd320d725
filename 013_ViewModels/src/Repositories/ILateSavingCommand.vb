' Registers ILateSavingRepository instances, saves their changes later, and clears them;
' IEditPinsCommand.EditPin accepts one optionally.
Imports Models.Repositories

Namespace Repositories
Public Interface ILateSavingCommand

    Sub AddLateSavingRepository(ByVal repository As ILateSavingRepository)

    Sub LateSaveChanges()

    Sub Clear()

End Interface
End Namespace
