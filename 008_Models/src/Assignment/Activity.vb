' Describes an activity with its color, name, short name and sort order, the organization
' assignments attached to it, and a deletion flag.
Namespace Assignment
Public Class Activity
    Public Property ActivityUID As Guid
    Public Property Assignments As IEnumerable(Of Organization.ActivityAssignment)
    Public Property Color As Integer
    Public Property IsDeleted As Boolean
    Public Property Name As String
    Public Property Shortname As String
    Public Property SortId As Integer
End Class
End Namespace
