Namespace Employments

''' <summary>
''' Repository um die aktiven Rollenzuweisungen aufzulisten
''' </summary>
Public Interface IListRoleAssignmentsRepository

    ''' <summary>
    ''' Fügt die Rollenzuweisung hinzu
    ''' </summary>
    Sub Add(ByVal assignment As ListRoleAssignment)

    ''' <summary>
    ''' Löscht die Rollenzuweisung
    ''' </summary>
    Sub Delete(ByVal assignment As ListRoleAssignment)


    ''' <summary>
    ''' No MarkAsChanged or SaveChanges here. Assignments can only be added, deleted or cleared.
    ''' </summary>
    Sub ClearChanges()


    ''' <summary>
    ''' Gibt an, welche Rollen einem Mitarbeiter zugewiesen sind
    ''' </summary>
    Function GetRoleAssignments(ByVal employmentId As Guid) As IList(Of ListRoleAssignment)

End Interface

End Namespace
