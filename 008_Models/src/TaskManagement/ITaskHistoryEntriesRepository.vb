Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Änderungsinformationen eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskHistoryEntriesRepository

        ''' <summary>
        ''' Fügt eine neue History zum Repository hinzu
        ''' </summary>
        ''' <param name="entry"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal entry As TaskHistoryEntry)

        ''' <summary>
        ''' Aktuaslisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="entry"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal entry As TaskHistoryEntry)

        ''' <summary>
        ''' Liefert alle History-Einträge eines Tasks
        ''' </summary>
        ''' <param name="taskUID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEntries(ByVal taskUID As Guid) As IEnumerable(Of TaskHistoryEntry)

        ''' <summary>
        ''' Liefert alle History-Einträge einer Liste von Task-Ids
        ''' </summary>
        ''' <param name="taskIds"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEntries(ByVal taskIds As IEnumerable(Of Guid)) As IList(Of TaskHistoryEntry)

    End Interface

End Namespace
