' Records whether one right is set for an employment within one program.
Imports HumanResourcesEnums
Namespace EmployeePortal
Public Class EmployeePrivilege
    Public Property EmploymentUID As Guid
    Public Property [Function] As Mitarbeiterrechte
    Public Property Program As ProgrammIds
    Public Property IsSet As Boolean
End Class
End Namespace
