Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Projekte
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskFoldersRepository

        ''' <summary>
        ''' Fügt ein neues Projekt zum Repository hinzu
        ''' </summary>
        ''' <param name="project"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal project As TaskFolder)

        ''' <summary>
        ''' Löscht ein Projekt
        ''' </summary>
        ''' <param name="project"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal project As TaskFolder)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="project"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal project As TaskFolder)

        ''' <summary>
        ''' Löscht alle Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Liefert ein einzelnes TaskFolder-Objekt
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetItem(ByVal id As Guid) As TaskFolder

        ''' <summary>
        ''' Liefert alle TaskFolder-Objekte zu einer Liste von Ids
        ''' </summary>
        ''' <param name="ids"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetItems(ByVal ids As IEnumerable(Of Guid)) As IList(Of TaskFolder)

        ''' <summary>
        ''' Liefert die durch den Query festgelegten TaskFolder-Objekte
        ''' </summary>
        ''' <param name="query"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetItems(ByVal query As Repositories.IQuery(Of TaskFolder)) As IEnumerable(Of TaskFolder)

        ''' <summary>
        ''' Liefert alle Projekte, auf die eine angemeldete Instanz zugreifen darf
        ''' </summary>
        ''' <param name="employmentId">Instanz</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentFolders(ByVal employmentId As Guid) As IEnumerable(Of TaskFolder)

    End Interface

End Namespace
