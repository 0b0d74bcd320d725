' Declares add, delete and change marking for default role assignments, and ClearChanges. The
' assignments are listed either per role id or per employment id.
Imports Models.Repositories

Namespace EmploymentRights

''' <summary>
''' Wählt die default Vors. für die Rollenrechte aus
''' </summary>
Public Interface IDefaultAssignmentsRepository

    Sub Add(ByVal assignment As DefaultAssignment)

    Sub Delete(ByVal assignment As DefaultAssignment)

    Sub MarkAsChanged(ByVal assignment As DefaultAssignment)

    Sub ClearChanges()

    Function GetRoleAssignments(ByVal roleId As Guid) As IList(Of DefaultAssignment)

    Function GetEmploymentRoleAssignments(ByVal employmentId As Guid) As IList(Of DefaultAssignment)

End Interface
End Namespace
