' Adds an assigned settlement model for an employment id and returns a List of
' AssignedSettlementModel.
Imports Models.EmployeesAdministration.Employment

Namespace Common
    Public Interface IAddAssignedSettlementModelCommand

        Function AddAssignedSettlementModelCommand(ByVal employmentUID As Guid) As List(Of AssignedSettlementModel)

    End Interface
End Namespace
