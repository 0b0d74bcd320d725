' Loads one support customer's info by id, or searches customers with a free text string.
Namespace Support

    Public Interface ISupportCustomerInfoRepository
        Function GetCustomerInfo(ByVal id As Guid) As SupportCustomerInfo

        Function SearchCustomer(ByVal SearchString As String) As IEnumerable(Of SupportCustomerSearchResult)
    End Interface

End Namespace
