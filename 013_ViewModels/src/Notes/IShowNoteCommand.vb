' Shows a note by Guid or by Note object and reports through WindowOpen whether its window is
' open. Listeners are added as INoteUpdateListener instances, but the remove method takes no
' argument.
Imports Models.Notes

Namespace Notes
Public Interface IShowNoteCommand

    ReadOnly Property WindowOpen As Boolean

    Sub ShowNote(ByVal noteId As Guid)
    Sub ShowNote(note As Note)

    Sub AddNoteChangedListener(listener As INoteUpdateListener)
    Sub RemoveNoteChangedListener()

End Interface
End Namespace
