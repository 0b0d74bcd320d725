Imports Models.EmployeesAdministration.Employment

''' <summary>
''' Tracks settlement models assigned to employments. GetAssignedSettlementModel is keyed by the
''' UID of the assignment, not of the settlement model, so a model UID passed there addresses a
''' different record. GetAssignedSettlementModels lists all assignments of one employment.
''' Pending changes from Add, Delete and MarkAsChanged reach storage through SaveChanges and are
''' dropped by ClearChanges.
''' </summary>
Public Interface IAssignedSettlementModelRepository

    ''' <summary>
    ''' Fügt zugewiesenes Lohnartenmodell zum Repository hinzu
    ''' </summary>
    ''' <param name="assignedSettlementModel">Das zugewiesene Lohnartenmodell</param>
    Sub Add(ByVal assignedSettlementModel As AssignedSettlementModel)

    ''' <summary>
    ''' Entfernt zugewiesenes Lohnartenmodell aus dem Repository
    ''' </summary>
    ''' <param name="assignedSettlementModel">Das zugewiesene Lohnartenmodell</param>
    Sub Delete(ByVal assignedSettlementModel As AssignedSettlementModel)

    ''' <summary>
    ''' Markiert zugewiesenes Lohnartenmodell als geändert
    ''' </summary>
    ''' <param name="assignedSettlementModel">Das zugewiesene Lohnartenmodell</param>
    Sub MarkAsChanged(ByVal assignedSettlementModel As AssignedSettlementModel)

    ''' <summary>
    ''' Löscht alle Änderungen des Repositories
    ''' </summary>
    Sub ClearChanges()

    ''' <summary>
    ''' Speichert alle Änderungen des Repositories
    ''' </summary>
    Sub SaveChanges()

    ''' <summary>
    ''' Gibt zugewiesenes Lohnartenmodell nach dessen UID zurück
    ''' </summary>
    ''' <returns>Das zugewiesene Lohnartenmodell mit der passenden UID</returns>
    ''' <param name="assignmentUID">Die UID der Zuweisung</param>
    Function GetAssignedSettlementModel(ByVal assignmentUID As Guid) As AssignedSettlementModel

    ''' <summary>
    ''' Gibt alle zugewiesene Lohnartenmodelle eines Beschäftigungsverhältnisses zurück
    ''' </summary>
    ''' <param name="employmentUID">Die UID des Beschäftigungsverhältnisses</param>
    ''' <returns>Die Liste mit den zugewiesenen Lohnartenmodellen der Beschäftigung</returns>
    Function GetAssignedSettlementModels(ByVal employmentUID As Guid) As List(Of AssignedSettlementModel)
End Interface
