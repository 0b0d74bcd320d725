Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf die den Projekten zugeordneten Angestellte und Teams
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskFoldersMembersRepository

        ''' <summary>
        ''' Fügt neue Teammitglieder zum Repository hinzu
        ''' </summary>
        ''' <param name="membership"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal membership As TaskFolderEmploymentMembership)

        ''' <summary>
        ''' Fügt neue Teammitglieder zum Repository hinzu
        ''' </summary>
        ''' <param name="membership"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal membership As TaskFolderTeamMembership)

        ''' <summary>
        ''' Löscht Teammitglieder aus dem Repository
        ''' </summary>
        ''' <param name="membership"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal membership As TaskFolderEmploymentMembership)

        ''' <summary>
        ''' Löscht Teammitglieder aus dem Repository
        ''' </summary>
        ''' <param name="membership"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal membership As TaskFolderTeamMembership)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="membership"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal membership As TaskFolderEmploymentMembership)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="membership"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal membership As TaskFolderTeamMembership)

        ''' <summary>
        ''' Löscht alle Änderungen im Repository
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen im Repository
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

        ''' <summary>
        ''' Liefert alle Teammitglieder eines Projekts
        ''' </summary>
        ''' <param name="projectId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentMemberships(ByVal projectId As Guid) As IList(Of TaskFolderEmploymentMembership)

        ''' <summary>
        ''' Liefert alle Teammitglieder eines Projekts
        ''' </summary>
        ''' <param name="projectId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTeamMemberships(ByVal projectId As Guid) As IList(Of TaskFolderTeamMembership)

    End Interface

End Namespace
