' Selection command that returns one Assignment and takes no arguments.
Imports Models.Assignment

Namespace Assignments.Commands
    Public Interface ISelectAssignmentCommand

        Function GetAssignment() As Assignment

    End Interface
End Namespace
