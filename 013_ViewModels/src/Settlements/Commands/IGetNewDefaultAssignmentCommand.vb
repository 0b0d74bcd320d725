' Declares a command producing a new default assignment for a given model id.
Imports Models.Settlements

Namespace Settlements.Commands
    Public Interface IGetNewDefaultAssignmentCommand

        Function GetDefaultAssignment(modelId As Guid) As ModelDefaultAssignment

    End Interface
End Namespace
