' Declares printing one note, addressed only by its Guid, with no return value.
Namespace Notes
Public Interface IPrintNoteCommand
    Sub PrintNote(ByVal NoteUID As Guid)
End Interface
End Namespace
