Namespace Events
    ''' <summary>
    ''' Members of events. By its doc, GetEventMembers returns only participants of the member
    ''' participant type, so other participant types are not included.
    ''' </summary>
    Public Interface IMembersRepository

        Sub Add(ByVal member As EventMember)
        Sub Delete(ByVal member As EventMember)
        Sub MarkAsChanged(ByVal member As EventMember)
        Sub ClearChanges()

        ''' <summary>
        ''' Liefert alle Teilnehmer für eine Veranstaltung
        ''' </summary>
        ''' <param name="eventId">Id der Veranstaltung.</param>
        ''' <returns>Alle Teilnehmer zur Veranstaltung EreignisID mit der Terminteilnehmerart 
        ''' Mitglied.</returns>
        Function GetEventMembers(ByVal eventId As Guid) As IEnumerable(Of EventMember)

    End Interface
End Namespace
