' Declares a parameterless command that returns the data of one stamping assignment.
Imports Models.Stamping

Namespace Stamping.Commands
    Public Interface ISelectStampingAssignmentsCommand
        Function GetAssignment() As AssignmentData
    End Interface
End Namespace
