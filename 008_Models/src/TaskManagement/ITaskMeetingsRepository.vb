Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf zugeordnete Termine und Conferences
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskMeetingsRepository

        ''' <summary>
        ''' Fügt eine neue Meetingzuordnung zum Repository hinzu
        ''' </summary>
        ''' <param name="link"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal link As MeetingLink)

        ''' <summary>
        ''' Löscht eine Meetingzuordnung aus dem Repository
        ''' </summary>
        ''' <param name="link"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal link As MeetingLink)

        ''' <summary>
        ''' Liefert alle Meetings eines Tasks
        ''' </summary>
        ''' <param name="taskUID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMeetings(ByVal taskUID As Guid) As IEnumerable(Of MeetingLink)

    End Interface

End Namespace
