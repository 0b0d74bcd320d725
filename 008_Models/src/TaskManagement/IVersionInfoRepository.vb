Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Versionsinformationen eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IVersionInfoRepository

        ''' <summary>
        ''' Fügt eine zum Repository hinzu
        ''' </summary>
        ''' <param name="info"></param>
        ''' <remarks></remarks>
        Sub Add(info As VersionInfo)

        ''' <summary>
        '''Löscht eine aus dem Repository
        ''' </summary>
        ''' <param name="info"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal info As VersionInfo)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="info"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal info As VersionInfo)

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

        ''' <summary>
        ''' Liefert eine einzelne Versionsinformation
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetInfo(ByVal id As Guid) As VersionInfo


        ''' <summary>
        ''' Liefert alle Versionsinforamtionen für den angegebenen Task
        ''' </summary>
        ''' <param name="taskId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTaskInfo(ByVal taskId As Guid) As IEnumerable(Of VersionInfo)
    End Interface

End Namespace
