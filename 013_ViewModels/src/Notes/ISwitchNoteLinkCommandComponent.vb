' Supplies an ISwitchNoteLinkCommand through one getter, so callers depend only on this component.
Namespace Notes
Public Interface ISwitchNoteLinkCommandComponent

    Function GetSwitchNoteLinkCommand() As ISwitchNoteLinkCommand

End Interface
End Namespace
