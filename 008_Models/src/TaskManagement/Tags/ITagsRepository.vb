Imports Models.TagsManagement
Imports Models.TaskManagement

Namespace TaskManagement.Tags

    ''' <summary>
    ''' Repository für den Zugriff auf Tags
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITagsRepository


        ''' <summary>
        ''' Liefert eine Liste aller verfügbaren Tags
        ''' </summary>
        ''' <param name="getDeleted"></param>
        ''' <param name="exclude">Liste der Tag-Ids, die ausgeschlossen werden sollen</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTags(ByVal getDeleted As Boolean, ByVal exclude As IEnumerable(Of Guid)) As IList(Of Tag)

        ''' <summary>
        ''' Liefert alle zu einem Task gehörenden Tags
        ''' </summary>
        ''' <param name="taskId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTaskTags(ByVal taskId As Guid) As IList(Of Tag)

        ''' <summary>
        ''' Ruft alle Tags ab, deren IDs in der bereitgestellten Liste vorhanden sind
        ''' </summary>
        ''' <param name="tagIds">Liste der Tag-Ids</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTags(ByVal tagIds As IEnumerable(Of Guid)) As IList(Of Tag)

        ''' <summary>
        ''' Fügt einen neuen Tag zum Repository hinzu
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal tag As Tag)

        ''' <summary>
        ''' Setzt das Tracken von Änderungen
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal tag As Tag)

        ''' <summary>
        ''' Löscht ein Tag aus dem Repository
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal tag As Tag)

        ''' <summary>
        ''' Fügt einen Tag zu einem Task zu
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <param name="taskId">Id des Tasks</param>
        ''' <remarks></remarks>
        Sub AddTaskTag(ByVal tag As Tag, ByVal taskId As Guid)

        ''' <summary>
        ''' Löscht einen Tag aus einem Task
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <param name="taskId">Id des Tasks</param>
        ''' <remarks></remarks>
        Sub DeleteTaskTag(ByVal tag As Tag, ByVal taskId As Guid)

        ''' <summary>
        ''' Löscht alle Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert die Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

    End Interface

End Namespace
