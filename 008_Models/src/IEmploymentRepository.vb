Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Holds employments. GetEmployment returns one record for its UID, while GetEmployments
''' returns a list for the Guid passed. A caller that expects exactly one item must use
''' GetEmployment. Add, Delete and MarkAsChanged stage changes, SaveChanges commits them and
''' ClearChanges discards whatever is still staged.
''' </summary>
Public Interface IEmploymentRepository

    ''' <summary>
    ''' Fügt Beschäftigungsverhältnisse zum Repository hinzu
    ''' </summary>
    ''' <param name="employment">Die Beschäftigungsverhältnisse</param>
    Sub Add(ByVal employment As EmployeesAdministration.Employment.Employment)

    ''' <summary>
    ''' Entfernt Beschäftigungsverhältnisse aus dem Repository
    ''' </summary>
    ''' <param name="employment">Die Beschäftigungsverhältnisse</param>
    Sub Delete(ByVal employment As EmployeesAdministration.Employment.Employment)

    ''' <summary>
    ''' Markiert Beschäftigungsverhältnisse als geändert
    ''' </summary>
    ''' <param name="employment">Die Beschäftigungsverhältnisse</param>
    Sub MarkAsChanged(ByVal employment As EmployeesAdministration.Employment.Employment)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt Beschäftigungsverhältnisse nach deren UID zurück
    ''' </summary>
    ''' <returns>Das Beschäftigungsverhältnisse mit der passenden UID</returns>
    ''' <param name="employmentUID">Der EmploymentUID des Beschäftigungsverhältnisses</param>
    Function GetEmployment(ByVal employmentUID As Guid) As EmployeesAdministration.Employment.Employment

    ''' <summary>
    ''' Gibt alle Beschäftigungsverhältnisse eines Mitarbeiters zurück
    ''' </summary>
    ''' <param name="employmentUID">Die EmploymentUID der Beschäftigungsverhältnisse</param>
    ''' <returns>Die Liste mit den Beschäftigungsverhältnissen</returns>
    Function GetEmployments(ByVal employmentUID As Guid) As List(Of EmployeesAdministration.Employment.Employment)

End Interface
