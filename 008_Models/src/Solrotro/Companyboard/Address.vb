' Plain data holder for a postal address; the country is stored as a value of the imported
' Ländercodes enumeration.
Imports HumanResourcesEnums

Namespace Solrotro.Companyboard
    Public Class Address
        Public Property AddressId As Guid
        Public Property Street As String
        Public Property Addition As String
        Public Property Postcode As String
        Public Property Place As String
        Public Property CountryCode As Ländercodes
    End Class
End Namespace
