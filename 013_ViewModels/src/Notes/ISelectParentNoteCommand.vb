' Declares selecting a parent Note from a sequence of notes, given the selected note's Guid.
Imports Models.Notes

Namespace Notes

Public Interface ISelectParentNoteCommand

    Function SelectParentNote(ByVal Notes As IEnumerable(Of Note), ByVal selectedNoteId As Guid) As Note

End Interface

End Namespace
