' Declares editing a pin for a PinLinkTyp and link Guid, optionally taking an ILateSavingCommand
' whose default is Nothing.
Imports ViewModels.Repositories

Namespace Pins
Public Interface IEditPinsCommand
    Sub EditPin(ByVal LinkTyp As HumanResourcesEnums.PinLinkTyp, ByVal LinkUID As Guid, Optional lateSaver As ILateSavingCommand = Nothing)
End Interface
End Namespace
