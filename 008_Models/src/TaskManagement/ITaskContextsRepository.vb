Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Contexts
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskContextsRepository

        ''' <summary>
        ''' Fügt einen neuen Context zum Repository hinzu
        ''' </summary>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal context As TaskContext)

        ''' <summary>
        ''' Löscht einen Context aus dem Repository
        ''' </summary>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal context As TaskContext)

        ''' <summary>
        ''' Aktualisiert das Tracken der Änderungen
        ''' </summary>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal context As TaskContext)

        ''' <summary>
        ''' Liefert einen einzelnen Context
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetItem(ByVal id As Guid) As TaskContext

        ''' <summary>
        ''' Liefert alle Items, die der Query entsprechen
        ''' </summary>
        ''' <param name="query"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetItems(ByVal query As Repositories.IQuery(Of TaskContext)) As IList(Of TaskContext)

        ''' <summary>
        ''' Liefert die aktuell gültigen Contexts
        ''' </summary>
        ''' <param name="getDeleted"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetCurrentContexts(Optional ByVal getDeleted As Boolean = False) As IList(Of TaskContext)

    End Interface

End Namespace
