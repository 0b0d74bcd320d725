' Holds one company record of a customer, with address, registration and tax identifiers, debtor
' and creditor numbers, a sort order and a validity range.
Imports HumanResourcesEnums

Namespace CustomerManagement

    Public Class CustomerCompany

        Public Property CompanyUID As Guid
        Public Property CustomerUID As Guid
        Public Property City As String
        Public Property CourtOfRegistration As String
        Public Property CreditorId As Integer
        Public Property DebitorId As Integer
        Public Property Firmation As String
        Public Property Lead As String
        Public Property Name As String
        Public Property Note As String
        Public Property NumberOfRegistration As String
        Public Property PostCode As String
        Public Property SalesTaxId As String
        Public Property SortId As Integer
        Public Property Street As String
        Public Property TaxId As String
        Public Property [Type] As Unternehmensformen
        Public Property ValidFrom As DateTime
        ''' <summary>
        ''' ValidTo is nullable while ValidFrom is not, so only the end of the range can be left
        ''' unset.
        ''' </summary>
        Public Property ValidTo As DateTime?

    End Class

End Namespace
