' Selects a business and department pair from the current business and department ids, with one
' flag per level saying whether an empty Guid is acceptable; both results come back together in
' one Tuple.
Namespace Assignments.Commands
    Public Interface ISelectBusinessDepartmentCommand

        Function GetAssignment(emptyGuidBusinessOk As Boolean,
                               emptyGuidDepartmentOk As Boolean,
                               currentBusiness As Guid,
                               currentDepartment As Guid) As Tuple(Of Models.Assignment.Business, Models.Assignment.Department)

    End Interface
End Namespace
