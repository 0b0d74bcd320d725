Namespace Solrotro

    ''' <summary>
    ''' Repository für den Zugriff auf Teamworking-Meetings
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IMeetingsRepository

        ''' <summary>
        ''' Liefert einen bestimmten Termin
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMeeting(ByVal id As Guid) As Meeting

        ''' <summary>
        ''' Liefert alle Teamworking-Meetings eines Kundenprojekts, an denen der Mitarbeiter direkt teilnehmen kann
        ''' </summary>
        ''' <param name="employmentUID"></param>
        ''' <param name="customerProjectUID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentProjectMeetings(ByVal employmentUID As Guid, ByVal customerProjectUID As Guid) As IEnumerable(Of Meeting)

        ''' <summary>
        ''' Liefert alle Teamworking-Meetings einer Liste von Kundenprojekten, an denen der Mitarbeiter direkt teilnehmen kann
        ''' </summary>
        ''' <param name="employmentUID"></param>
        ''' <param name="customerProjectUIDs">Liste von Kundenprojekten</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentProjectMeetings(ByVal employmentUID As Guid, ByVal customerProjectUIDs As IEnumerable(Of Guid)) As IEnumerable(Of Meeting)

    End Interface

End Namespace
