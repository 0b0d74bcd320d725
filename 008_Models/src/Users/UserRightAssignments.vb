' Lists a user's permitted company, business and department ids; each starts as an empty array.
Namespace Users

    Public Class UserRightAssignments
        Public Property Companies As IEnumerable(Of Guid) = New Guid() {}
        Public Property Businesses As IEnumerable(Of Guid) = New Guid() {}
        Public Property Departments As IEnumerable(Of Guid) = New Guid() {}
    End Class

End Namespace
