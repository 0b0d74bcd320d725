Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Holds exceptions to the default working time per employment. An exception is fetched either
''' by its own UID or together with all others of one employment UID. As with the other
''' repositories here, Add, Delete and MarkAsChanged stage changes. SaveChanges commits them and
''' ClearChanges throws them away.
''' </summary>
Public Interface IDefaultWorkingTimeExceptionRepository

    ''' <summary>
    ''' Fügt Regelverstöße zum Repository hinzu
    ''' </summary>
    ''' <param name="defaultWorkingTimeException">Der Regelverstoß</param>
    Sub Add(ByVal defaultWorkingTimeException As DefaultWorkingTimeException)

    ''' <summary>
    ''' Entfernt Regelverstöße aus dem Repository
    ''' </summary>
    ''' <param name="defaultWorkingTimeException">Der Regelverstoß</param>
    Sub Delete(ByVal defaultWorkingTimeException As DefaultWorkingTimeException)

    ''' <summary>
    ''' Markiert Regelverstöße als geändert
    ''' </summary>
    ''' <param name="defaultWorkingTimeException">Der Regelverstoß</param>
    Sub MarkAsChanged(ByVal defaultWorkingTimeException As DefaultWorkingTimeException)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt einen Regelverstoß nach dessen UID zurück
    ''' </summary>
    ''' <returns>Der Regelverstoß mit der passenden UID</returns>
    ''' <param name="defaultWorkingTimeExceptionUID">Die UID des Regelverstoßes</param>
    Function GetDefaultWorkingTimeException(ByVal defaultWorkingTimeExceptionUID As Guid) As DefaultWorkingTimeException

    ''' <summary>
    ''' Gibt alle Regelverstöße eines Beschäftigungsverhältnisses zurück
    ''' </summary>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <returns>Die Liste mit den Regelverstößen</returns>
    Function GetDefaultWorkingTimeExceptions(ByVal employmentUID As Guid) As List(Of DefaultWorkingTimeException)

End Interface
