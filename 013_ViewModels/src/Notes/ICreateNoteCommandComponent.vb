' Supplies an ICreateNoteCommand through a single getter for callers that need one.
Namespace Notes
Public Interface ICreateNoteCommandComponent

    Function GetCreateNoteCommand() As ICreateNoteCommand

End Interface
End Namespace
