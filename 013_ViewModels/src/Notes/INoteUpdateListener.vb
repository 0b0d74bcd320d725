' Callback contract that receives the changed Note; IShowNoteCommand.AddNoteChangedListener
' accepts implementations of it.
Imports Models.Notes

Namespace Notes

Public Interface INoteUpdateListener
    Sub NoteChanged(note As Models.Notes.Note)
End Interface

End Namespace
