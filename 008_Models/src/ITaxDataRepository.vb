Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Holds tax data per employment, found by its own UID or listed per employment UID. Add,
''' Delete and MarkAsChanged stage changes, SaveChanges commits them and ClearChanges discards
''' them. Both lookups take a Guid, so only the parameter name tells a record UID from an
''' employment UID.
''' </summary>
Public Interface ITaxDataRepository

    ''' <summary>
    ''' Fügt Steuerdaten zum Repository hinzu
    ''' </summary>
    ''' <param name="taxData">Die Steuerdaten</param>
    Sub Add(ByVal taxData As TaxData)

    ''' <summary>
    ''' Entfernt Steuerdaten aus dem Repository
    ''' </summary>
    ''' <param name="taxData">Die Steuerdaten</param>
    Sub Delete(ByVal taxData As TaxData)

    ''' <summary>
    ''' Markiert Steuerdaten als geändert
    ''' </summary>
    ''' <param name="taxData">Die Steuerdaten</param>
    Sub MarkAsChanged(ByVal taxData As TaxData)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt Steuerdaten nach deren UID zurück
    ''' </summary>
    ''' <returns>Die Steuerdaten mit der passenden UID</returns>
    ''' <param name="taxDataUID">Der TaxDataUID der Steuerdaten</param>
    Function GetTaxData(ByVal taxDataUID As Guid) As TaxData

    ''' <summary>
    ''' Gibt alle Steuerdaten eines Beschäftigungsverhältnisses zurück
    ''' </summary>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <returns>Die Liste mit den Steuerdaten der Beschäftigung</returns>
    Function GetEmploymentTaxDatas(ByVal employmentUID As Guid) As List(Of TaxData)
End Interface
