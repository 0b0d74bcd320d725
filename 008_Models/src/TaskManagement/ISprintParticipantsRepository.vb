Namespace TaskManagement

    ''' <summary>
    ''' Repository zum Datenzugriff auf Teilnehmer
    ''' an einem Sprint
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ISprintParticipantsRepository

        ''' <summary>
        ''' Fügt eine neue Teilnehmer zum Repository hinzu
        ''' </summary>
        ''' <param name="participant"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal participant As SprintParticipant)

        ''' <summary>
        ''' Löscht einen TEilnehmer aus dem Repository
        ''' </summary>
        ''' <param name="participant"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal participant As SprintParticipant)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="participant"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal participant As SprintParticipant)

        ''' <summary>
        ''' Löscht die Verfolgung von Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert die bisherigen Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

        ''' <summary>
        ''' Liefert alle Teilnehmer an einem Sprint
        ''' </summary>
        ''' <param name="sprintId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetParticipants(ByVal sprintId As Guid) As IEnumerable(Of SprintParticipant)

        ''' <summary>
        ''' Liefert die Teilnehmer zu den angegebenen Sprint-Ids
        ''' </summary>
        ''' <param name="sprintIds"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetParticipants(ByVal sprintIds As IEnumerable(Of Guid)) As IEnumerable(Of SprintParticipant)

    End Interface

End Namespace
