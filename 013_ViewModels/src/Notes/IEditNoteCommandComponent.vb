' Provides an IEditNoteCommand through one getter, so callers depend only on this component.
Namespace Notes

Public Interface IEditNoteCommandComponent

    Function GetEditNoteCommand() As IEditNoteCommand

End Interface

End Namespace
