' Declares editing the notes tied to a link type and link Guid, with a Boolean outcome.
Namespace Notes
Public Interface IEditLinkedNotesCommand

    Function EditLinkedNotes(ByVal linkType As HumanResourcesEnums.NotizenLinkTypen, ByVal linkUID As Guid) As Boolean

End Interface
End Namespace
