' Links one activity to one business and one department by their Guids.
Namespace Organization
    Public Class ActivityAssignment
        Public Property ActivityUID As Guid
        Public Property BusinessUID As Guid
        Public Property DepartmentUID As Guid
    End Class
End Namespace
