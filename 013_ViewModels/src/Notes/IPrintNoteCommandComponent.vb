' Hands out an IPrintNoteCommand through one getter, keeping callers off the concrete type.
Namespace Notes
Public Interface IPrintNoteCommandComponent
    Function GetPrintNoteCommand() As IPrintNoteCommand
End Interface
End Namespace
