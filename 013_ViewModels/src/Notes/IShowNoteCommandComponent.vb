' Provides an IShowNoteCommand through a single getter for callers that need one.
Namespace Notes
Public Interface IShowNoteCommandComponent

    Function GetShowNoteCommand() As IShowNoteCommand

End Interface
End Namespace
