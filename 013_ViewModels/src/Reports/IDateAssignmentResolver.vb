' Resolves the DateAssignmentTyp value used when reports assign dates.
Namespace Reports
Public Interface IDateAssignmentResolver

    ReadOnly Property DateAssignment() As HumanResourcesEnums.DateAssignmentTyp

End Interface
End Namespace
