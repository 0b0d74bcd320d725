' Adds a DutyStroke for an employment from street, zip and town strings and returns a List of
' DutyStroke.
Imports Models.EmployeesAdministration.Employment

Namespace Common
    Public Interface IAddDutyStrokeCommand

        Function AddDutyStrokeCommand(ByVal employmentUID As Guid, ByVal street As String, ByVal zip As String, ByVal town As String) As List(Of DutyStroke)

    End Interface
End Namespace
