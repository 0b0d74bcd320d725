' Carries one row of the info board's presence list as plain properties: the employee, their
' department and workplace, a presence state with its name and icon, and a separate break flag.
Imports Models.Employees

Namespace Infoboard
  Public Class PresenceListEntry
    Public Property BusinessUID As System.Guid
    Public Property DepartmentColor As System.Int32
    Public Property DepartmentUID As System.Guid
    Public Property EmploymentUID As System.Guid
    Public Property Foto As System.Byte()
    Public Property IsInBreak As System.Boolean
    Public Property Nickname As System.String
    Public Property PresenceIcon As System.Byte()
    Public Property PresenceName As System.String
    Public Property State As Models.Employees.PresenceStates
    Public Property WorkplaceShortname As System.String

  End Class
End Namespace
