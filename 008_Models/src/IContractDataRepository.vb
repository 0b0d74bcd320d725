Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Unlike the sibling employment repositories, this one offers no list per employment. Contract
''' data is reached only through its own UID, so a caller must already hold that UID. Changes
''' stay pending until SaveChanges or ClearChanges.
''' </summary>
Public Interface IContractDataRepository

    ''' <summary>
    ''' Fügt Vertragsdaten zum Repository hinzu
    ''' </summary>
    ''' <param name="contractData">Die Vertragsdaten</param>
    Sub Add(ByVal contractData As ContractData)

    ''' <summary>
    ''' Entfernt Vertragsdaten aus dem Repository
    ''' </summary>
    ''' <param name="contractData">Die Vertragsdatum</param>
    Sub Delete(ByVal contractData As ContractData)

    ''' <summary>
    ''' Markiert Vertragsdaten als geändert
    ''' </summary>
    ''' <param name="contractData">Die Vertragsdaten</param>
    Sub MarkAsChanged(ByVal contractData As ContractData)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt Vertragsdaten nach deren UID zurück
    ''' </summary>
    ''' <returns>Die Vertragsdaten mit der passenden UID</returns>
    ''' <param name="contractDataUID">Der ContractDataUID der Vertragsdaten</param>
    Function GetContractData(ByVal contractDataUID As Guid) As ContractData


End Interface
