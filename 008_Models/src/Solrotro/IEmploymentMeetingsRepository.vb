Imports HumanResourcesEnums

Namespace Solrotro

    ''' <summary>
    ''' Repository zum Datenzugriff auf Meetings eines Mitarbeiters
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IEmploymentMeetingsRepository

        ''' <summary>
        ''' Liefert alle Meetings, an denen ein Mitarbeiter innerhalb des Zeitfensters teilnimmt
        ''' </summary>
        ''' <param name="employmentUID">Id des Mitarbeiters</param>
        ''' <param name="startDate">Zeitfenster, Startdatum</param>
        ''' <param name="endDate">Zeitfenster, Endedatum</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentMeetingParticipations(employmentUID As Guid, ByVal startDate As DateTime, ByVal endDate As DateTime) As IEnumerable(Of EmploymentMeetingParticipations)

        ''' <summary>
        ''' Ändert den Teilnahmestatus eines Mitarbeiters an einem Termin
        ''' </summary>
        ''' <param name="participantUID"></param>
        ''' <param name="state"></param>
        ''' <remarks></remarks>
        Sub SetParticipationState(ByVal participantUID As Guid, ByVal state As TerminTeilnahmeStatus)

    End Interface

End Namespace
