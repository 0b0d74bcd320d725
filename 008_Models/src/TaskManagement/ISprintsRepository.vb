Imports HumanResourcesEnums

Namespace TaskManagement

    ''' <summary>
    ''' Repository zum Datenzugriff auf Sprints
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ISprintsRepository

        ''' <summary>
        ''' Fügt einen Sprint zum Repository hinzu
        ''' </summary>
        ''' <param name="sprint"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal sprint As Sprint)

        ''' <summary>
        ''' Entfernt einen Sprint aus dem Repos
        ''' </summary>
        ''' <param name="sprint"></param>
        ''' <remarks></remarks>
        Sub Remove(ByVal sprint As Sprint)
        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="sprint"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal sprint As Sprint)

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
        ''' Liefert eine Liste aller Sprints zur Verwendung für angemeldete Instanzen
        ''' </summary>
        ''' <param name="employmentId">Angemeldete Instanz</param>
        ''' <param name="day">Tag, zu dem die aktuellen Sprints geliefert werden sollen</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentSprints(ByVal employmentId As Guid, day As Date) As IEnumerable(Of Sprint)

        ''' <summary>
        ''' Liefert eine Liste aller Sprints zur Verwendung für angemeldete Instanzen
        ''' </summary>
        ''' <param name="employmentIds">Angemeldete Instanzen</param>
        ''' <param name="day">Tag, zu dem die aktuellen Sprints geliefert werden sollen</param>
        ''' <param name="states">Liste der geasuchten Stati</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentSprints(ByVal employmentIds As IEnumerable(Of Guid), day As Date, states As IEnumerable(Of SprintStatuswerte)) As IEnumerable(Of Sprint)

        ''' <summary>
        ''' Liefert die Sprints der angegebenen Businesses und Bereiche
        ''' </summary>
        ''' <param name="businesses">Business Ids</param>
        ''' <param name="departments">Department Ids</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetSprints(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid)) As IList(Of Sprint)

        ''' <summary>
        ''' Liefert den Sprint mit der angegebenen Id
        ''' </summary>
        ''' <param name="sprintId">Id des Sprints</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetSprint(ByVal sprintId As Guid) As Sprint

        ''' <summary>
        ''' Prüft, ob der angegebene Angestellte auf den Sprint zugreifen darf
        ''' </summary>
        ''' <param name="employmentId">Angestellter</param>
        ''' <param name="sprintId">Sprint</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function ParticpantCanAccessSprint(ByVal employmentId As Guid, ByVal sprintId As Guid) As Boolean

    End Interface

End Namespace
