' Despite its model-like name, this is a repository for EmploymentMailServerAssignment. It has
' change and save members and lists every assignment of one mail server by server id.
Namespace Mails
    Public Interface IEmploymentMailServerAssignment

        Sub Add(assignment As EmploymentMailServerAssignment)
        Sub Delete(assignment As EmploymentMailServerAssignment)
        Sub MarkAsChanged(assignment As EmploymentMailServerAssignment)

        Sub SaveChanges()
        Sub ClearChanges()

        Function GetServerAssignments(serverId As Guid) As IList(Of EmploymentMailServerAssignment)

    End Interface
End Namespace
