Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Holds duty strokes per employment. GetDutyStroke expects the UID of the stroke itself, while
''' GetDutyStrokes expects the UID of the owning employment. Both are Guids, so passing the
''' wrong one looks up by the wrong key. Staged changes are committed with SaveChanges and
''' discarded with ClearChanges.
''' </summary>
Public Interface IDutyStrokeRepository

    ''' <summary>
    ''' Fügt Rechentakte zum Repository hinzu
    ''' </summary>
    ''' <param name="dutyStroke">Die Rechentakte</param>
    Sub Add(ByVal dutyStroke As DutyStroke)

    ''' <summary>
    ''' Entfernt Rechentakte aus dem Repository
    ''' </summary>
    ''' <param name="dutyStroke">Die Rechentakte</param>
    Sub Delete(ByVal dutyStroke As DutyStroke)

    ''' <summary>
    ''' Markiert Rechentakte als geändert
    ''' </summary>
    ''' <param name="dutyStroke">Die Rechentakte</param>
    Sub MarkAsChanged(ByVal dutyStroke As DutyStroke)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt Rechentakte nach deren UID zurück
    ''' </summary>
    ''' <returns>Die Rechentakte mit der passenden UID</returns>
    ''' <param name="dutyStrokeUID">Der DutyStrokeUID der Rechentakte</param>
    Function GetDutyStroke(ByVal dutyStrokeUID As Guid) As DutyStroke

    ''' <summary>
    ''' Gibt alle Rechentakte eines Beschäftigungsverhältnisses zurück
    ''' </summary>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <returns>Die Liste mit den Rechentakten der Beschäftigung</returns>
    Function GetDutyStrokes(ByVal employmentUID As Guid) As List(Of DutyStroke)

End Interface
