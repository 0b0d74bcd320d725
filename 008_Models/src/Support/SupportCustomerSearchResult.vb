' Describes one customer search hit with name, city, postcode and an optional reference partner
' whose key may be Nothing.
Namespace Support
    Public Class SupportCustomerSearchResult
        Public Property CustomerUID As Guid
        Public Property CustomerName As String
        Public Property ReferencePartnerUID As Guid?
        Public Property ReferencePartnerName As String
        Public Property City As String
        Public Property PostCode As String
    End Class
End Namespace
