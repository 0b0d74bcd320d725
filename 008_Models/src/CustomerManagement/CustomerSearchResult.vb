' Flattened row for one customer search hit, with display strings and an optional reference
' partner whose Guid is nullable.
Namespace CustomerManagement
Public Class CustomerSearchResult
    Public Property CustomerUID As Guid
    Public Property CustomerName As String
    Public Property ReferencePartnerUID As Guid?
    Public Property ReferencePartnerName As String
    Public Property City As String
    Public Property Street As String
    Public Property ContactInfo As String
End Class
End Namespace
