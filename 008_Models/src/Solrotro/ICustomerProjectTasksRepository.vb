Imports Models.Repositories

Namespace Solrotro

    ''' <summary>
    ''' Repository für den Zugriff auf die Tasks eines Projekts
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ICustomerProjectTasksRepository

        ''' <summary>
        ''' Liefert einen Task eines Projekts
        ''' </summary>
        ''' <param name="taskId"></param>
        ''' <param name="bucketSetUID"></param>
        ''' <param name="internalSort">Sortierung der internen Darstellung</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTask(ByVal taskId As Guid, Optional bucketSetUID As Guid? = Nothing, Optional ByVal internalSort As Integer = 0) As ProjectTaskData

        ''' <summary>
        ''' Liefert alle Tasks eines bestimmten Projekts ohne SubTasks
        ''' </summary>
        ''' <param name="projectUIDs"></param>
        ''' <param name="query">Suchkriteriem</param>
        ''' <param name="loadSubTasks">Flag, ob SubTasks geladen werden soll</param>
        ''' <param name="sortSubTasks">Flag, ob die SubTasks sortiert werden sollen</param>
        ''' <param name="bucketSetUID">Id des Bucket-Sets, auf das ggf. zugegriffen werden soll. Nötig, wenn nicht der aktuell gängige Satz verwendet werden soll.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasks(ByVal projectUIDs As IEnumerable(Of Guid), Optional query As IQuery(Of ProjectTaskData) = Nothing, Optional ByVal bucketSetUID As Guid? = Nothing, Optional loadSubTasks As Boolean = True,
                          Optional sortSubTasks As Boolean = True) As IEnumerable(Of ProjectTaskData)

        ''' <summary>
        ''' Setzt die interne Task-Sortierung
        ''' </summary>
        ''' <param name="tasks"></param>
        ''' <remarks></remarks>
        Sub SetTaskInternalSort(ByVal tasks As List(Of ProjectTaskData))

        ''' <summary>
        ''' Aktualisiert die Versorgung des Repositories mit Änderungen 
        ''' </summary>
        ''' <param name="task"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal task As ProjectTaskData)

        ''' <summary>
        ''' Speichert die Änderungen ab
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

        ''' <summary>
        ''' Löscht alle Änderungen 
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()
    End Interface

End Namespace
