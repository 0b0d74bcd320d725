''' <summary>
''' Tracks the yearly data of an employment. Add, Delete and MarkAsChanged record pending
''' changes that SaveChanges writes and ClearChanges discards. GetAnualData takes no record UID.
''' The employment UID together with the year selects one record, so that pair is the lookup
''' key. GetEmploymentAnualDatas returns all years of the employment.
''' </summary>
Public Interface IAnualDataRepository
    ''' <summary>
    ''' Fügt Jahresdaten zum Repository hinzu
    ''' </summary>
    ''' <param name="anualData">Die Jahresdaten</param>
    Sub Add(ByVal anualData As EmployeesAdministration.Employment.AnualData)

    ''' <summary>
    ''' Entfernt Jahresdaten aus dem Repository
    ''' </summary>
    ''' <param name="anualData">Die Jahresdaten</param>
    Sub Delete(ByVal anualData As EmployeesAdministration.Employment.AnualData)

    ''' <summary>
    ''' Markiert Jahresdaten als geändert
    ''' </summary>
    ''' <param name="anualData">Die Jahresdaten</param>
    Sub MarkAsChanged(ByVal anualData As EmployeesAdministration.Employment.AnualData)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt die Jahresdaten eines Beschäftigungsverhältnisses für ein Jahr zurück
    ''' </summary>
    ''' <returns>Die Jahresdaten mit der passenden UID</returns>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <param name="year">Das Jahr</param>
    Function GetAnualData(ByVal employmentUID As Guid, ByVal year As Integer) As EmployeesAdministration.Employment.AnualData

    ''' <summary>
    ''' Gibt alle Anualdatas eines Beschäftigungsverhältnisses zurück
    ''' </summary>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <returns>Die Liste mit den Jahresdaten der Beschäftigung</returns>
    Function GetEmploymentAnualDatas(ByVal employmentUID As Guid) As List(Of EmployeesAdministration.Employment.AnualData)
End Interface
