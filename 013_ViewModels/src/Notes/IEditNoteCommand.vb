' Declares editing a single note by its Guid, with a Boolean outcome for the caller.
Namespace Notes

Public Interface IEditNoteCommand

    Function EditNote(ByVal id As Guid) As Boolean

End Interface

End Namespace
