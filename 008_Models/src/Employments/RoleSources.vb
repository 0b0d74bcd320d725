' Role origins: DefaultAssignment at 0, EmploymentAssignment at 1.
Namespace Employments
Public Enum RoleSources As Integer
    DefaultAssignment = 0
    EmploymentAssignment = 1
End Enum
End Namespace
