Namespace Solrotro

    ''' <summary>
    ''' Repository für die Arbeit mit dem Mitarbeiter eines Projekts
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ICustomerProjectMemberRepository

        ''' <summary>
        ''' Fügt einen Terminteilnehmer zum Repository hinzu
        ''' </summary>
        ''' <param name="member">Teilnehmer</param>
        ''' <remarks></remarks>
        Sub Add(ByVal member As CustomerProjectMember)

        ''' <summary>
        ''' Entfernt einen Terminteilnehmer aus dem Repository
        ''' </summary>
        ''' <param name="member">Teilnehmer</param>
        ''' <remarks></remarks>
        Sub Remove(ByVal member As CustomerProjectMember)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="member">Teilnehmer</param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal member As CustomerProjectMember)

        ''' <summary>
        ''' Löscht das Tracken aller Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert die Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

        ''' <summary>
        ''' Liefert die Mitarbeiter zu einem angegebenen Project
        ''' </summary>
        ''' <param name="projectId">Id des Projects</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetProjectMember(ByVal projectId As Guid) As IEnumerable(Of CustomerProjectMember)

        ''' <summary>
        ''' Liefert die Mitarbeiter zu den angegebenen Projects
        ''' </summary>
        ''' <param name="projectIds">Liste der Projectsöid</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetProjectMember(ByVal projectIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerProjectMember)
    End Interface

End Namespace
