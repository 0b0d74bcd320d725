' Describes a named, sortable bucket set tied to a business and department, keeping their names
' beside the identifiers.
Namespace ScrumBuckets
    Public Class BucketSet
        Public Property BucketSetUID As Guid
        Public Property Name As String
        Public Property ShortName As String
        Public Property SortID As Integer
        Public Property BusinessUID As Guid
        Public Property BusinessName As String
        Public Property DepartmentUID As Guid
        Public Property DepartmentName As String
    End Class
End Namespace
