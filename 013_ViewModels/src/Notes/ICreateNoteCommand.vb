Imports Models.Notes

Namespace Notes
''' <summary>
''' The overload that takes a required Date is the one that also sets a reminding and shows the
''' note. Omitting the day selects the plain overload. linkType and linkUID name the object the note
''' attaches to.
''' </summary>
Public Interface ICreateNoteCommand

    ''' <summary>
    ''' Creates a new note
    ''' </summary>
    ''' <param name="parentUID">Uid of parent note. If set, the new note will inherit link of parent note and corresponding properties.</param>
    ''' <returns>The created note</returns>
    Function CreateNote(ByVal linkType As HumanResourcesEnums.NotizenLinkTypen, ByVal linkUID As Guid, Optional parentUID As Guid? = Nothing, Optional rootUID As Guid? = Nothing) As Note

    ''' <summary>
    ''' Creates a new note, set a reminding and show it
    ''' </summary>
    ''' <param name="parentUID">Uid of parent note. If set, the new note will inherit link of parent note and corresponding properties.</param>
    ''' <returns>The created note</returns>
    Function CreateNote(ByVal linkType As HumanResourcesEnums.NotizenLinkTypen, ByVal linkUID As Guid, ByVal day As Date, Optional parentUID As Guid? = Nothing, Optional rootUID As Guid? = Nothing) As Note

End Interface
End Namespace
