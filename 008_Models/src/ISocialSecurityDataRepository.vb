Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Holds social security data per employment. A record is found by its own UID, or listed with
''' all other records of one employment UID. Changes made through Add, Delete and MarkAsChanged
''' remain staged until SaveChanges commits them or ClearChanges discards them.
''' </summary>
Public Interface ISocialSecurityDataRepository

    ''' <summary>
    ''' Fügt Sozialversicherungsdaten zum Repository hinzu
    ''' </summary>
    ''' <param name="socialSecurityData">Die Sozialversicherungsdaten</param>
    Sub Add(ByVal socialSecurityData As SocialSecurityData)

    ''' <summary>
    ''' Entfernt Sozialversicherungsdaten aus dem Repository
    ''' </summary>
    ''' <param name="socialSecurityData">Die Sozialversicherungsdaten</param>
    Sub Delete(ByVal socialSecurityData As SocialSecurityData)

    ''' <summary>
    ''' Markiert Sozialversicherungsdaten als geändert
    ''' </summary>
    ''' <param name="socialSecurityData">Die Sozialversicherungsdaten</param>
    Sub MarkAsChanged(ByVal socialSecurityData As SocialSecurityData)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt Sozialversicherungsdaten nach deren UID zurück
    ''' </summary>
    ''' <returns>Die Sozialversicherungsdaten mit der passenden UID</returns>
    ''' <param name="socialSecurityDataUID">Der SocialSecurityDataUID der Sozialversicherungsdaten</param>
    Function GetSocialSecurityData(ByVal socialSecurityDataUID As Guid) As SocialSecurityData

    ''' <summary>
    ''' Gibt alle Sozialversicherungsdaten eines Beschäftigungsverhältnisses zurück
    ''' </summary>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <returns>Die Liste mit den Sozialversicherungsdaten der Beschäftigung</returns>
    Function GetEmploymentSocialSecurityDatas(ByVal employmentUID As Guid) As List(Of SocialSecurityData)
End Interface
