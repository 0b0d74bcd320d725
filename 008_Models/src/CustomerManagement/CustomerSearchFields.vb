' Filter set for customer searches: text criteria are strings, and multi-value criteria are
' sequences of Guids or of the imported enums. Every property is Nothing until assigned.
Imports HumanResourcesEnums

Namespace CustomerManagement
Public Class CustomerSearchFields
    Public Property City As String
    Public Property CompanyName As String
    ''' <summary>
    ''' A String here, unlike the Integer Customer.Id.
    ''' </summary>
    Public Property CustomerId As String
    Public Property Description As String
    Public Property Email As String
    Public Property FirstName As String
    Public Property LastName As String
    Public Property PostCode As String
    Public Property SearchName As String
    Public Property Telefone As String

    Public Property Branches As IEnumerable(Of Guid)

    Public Property States As IEnumerable(Of Guid)
    Public Property Types As IEnumerable(Of Kundentypen)
    Public Property VIPLevels As IEnumerable(Of KundenVIPLevel)
End Class
End Namespace
