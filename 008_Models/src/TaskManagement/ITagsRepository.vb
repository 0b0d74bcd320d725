Imports Models.TagsManagement

Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Tags
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete("This repository is only used by the old task-dialog.Use the new repository: 'Models.TaskManagement.Tags.ITagsRepository' instead.")>
    Public Interface ITagsRepository


        ''' <summary>
        ''' Liefert eine Liste aller verfügbaren Tags
        ''' </summary>
        ''' <param name="getDeleted"></param>
        ''' <param name="exclude">Liste der Tag-Ids, die ausgeschlossen werden sollen</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTags(ByVal getDeleted As Boolean, ByVal exclude As IEnumerable(Of Guid)) As IList(Of TagData)

    End Interface

End Namespace
