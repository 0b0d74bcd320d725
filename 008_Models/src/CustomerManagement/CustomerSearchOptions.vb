' Four independent flags passed to ICustomerListRepository.SearchCustomers; as a structure, its
' default value has all four set to False.
Namespace CustomerManagement
    Public Structure CustomerSearchOptions

        Public SearchInAddresses As Boolean
        Public SearchInCompanies As Boolean
        Public SearchInContacts As Boolean
        Public SearchInCustomers As Boolean

    End Structure
End Namespace
