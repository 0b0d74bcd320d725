Imports Models.TaskManagement
Imports Models.TaskManagement.Search

Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf List-Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IListTaskRepository

        ''' <summary>
        ''' Liefert einen bestimmten Task
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTask(ByVal id As Guid) As ListTask

        ''' <summary>
        ''' Liefert eine Liste von Tasks
        ''' </summary>
        ''' <param name="ids"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasks(ByVal ids As IEnumerable(Of Guid)) As IList(Of ListTask)

        ''' <summary>
        ''' Liefert eine Liste von Tasks anhand einer SmartView-Konfiguration
        ''' </summary>
        ''' <param name="view">Smart-View-Konfiguration</param>
        ''' <param name="userEmploymentId">Basis-Anstellung</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasks(ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of ListTask)

        ''' <summary>
        ''' Liefert eine Liste von Tasks, die einer komplexen Suchanfrage entsprechen
        ''' </summary>
        ''' <param name="parameters">Suchparameter</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SearchTasks(ByVal parameters As SearchTaskParameters) As IList(Of ListTask)

    End Interface

End Namespace
