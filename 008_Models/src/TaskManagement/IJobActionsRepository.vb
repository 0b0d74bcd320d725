Imports Models.TaskManagement

Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Job-Actions
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IJobActionsRepository


        ''' <summary>
        ''' Fügt eine neue Job-Action zum Repository hinzu 
        ''' </summary>
        ''' <param name="action"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal action As JobAction)
        ''' <summary>
        ''' aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="action"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal action As JobAction)
        ''' <summary>
        ''' Speichert die vorgenommenen Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()
        Sub SaveChanges()

        ''' <summary>
        ''' Erzeugt eine neue Action vom angegebenen Typ für eine Liste von Jobs
        ''' </summary>
        ''' <param name="actionData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Add(ByVal actionData As NewActionData) As JobAction

        ''' <summary>
        ''' Liefert eine Action anhand ihrer Id
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetAction(ByVal id As Guid) As JobAction
        ''' <summary>
        ''' Liefert alle Actions für einen bestimmten Job
        ''' </summary>
        ''' <param name="jobId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetActions(ByVal jobId As Guid) As IEnumerable(Of JobAction)
        ''' <summary>
        ''' Liefert eine Liste aller Typen, die als Basis für neue Actions dienen können
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTypes() As IEnumerable(Of Common.Type)

    End Interface

End Namespace
