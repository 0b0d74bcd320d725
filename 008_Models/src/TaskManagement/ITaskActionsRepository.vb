Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Aktionen eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskActionsRepository

        ''' <summary>
        ''' Fügt eine Aktion zum Repository hinzu
        ''' </summary>
        ''' <param name="action"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal action As TaskActionData)

        ''' <summary>
        ''' Löscht alle Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Löscht eine Aktion aus dem Repository
        ''' </summary>
        ''' <param name="action"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal action As TaskActionData)

        ''' <summary>
        ''' Aktualisiert das Tracken der Änderungen
        ''' </summary>
        ''' <param name="action"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal action As TaskActionData)


        ''' <summary>
        ''' liefert die Aktionen zum angegebenen Task
        ''' </summary>
        ''' <param name="taskId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTaskActions(ByVal taskId As Guid) As IEnumerable(Of TaskActionData)

    End Interface

End Namespace
