' Describes an activity with display name, color and sort position, and the businesses and
' departments it belongs to, each referenced only by Guid.
Imports HumanResourcesEnums

Namespace Organization
    Public Class Activity
        Public Property ActivityUID As Guid
        Public Property Businesses As IEnumerable(Of Guid)
        Public Property Color As Integer
        Public Property Departments As IEnumerable(Of Guid)
        Public Property Name As String
        Public Property ShortName As String
        Public Property SortId As Integer
    End Class
End Namespace
