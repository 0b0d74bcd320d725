' Describes a business unit with its company and region, referenced by Guid, plus display name,
' short name and color.
Namespace Organization
    Public Class Business
        Public Property BusinessUID As Guid
        Public Property CompanyUID As Guid
        Public Property RegionUID As Guid
        Public Property Color As Integer
        Public Property Name As String
        Public Property ShortName As String
    End Class
End Namespace
