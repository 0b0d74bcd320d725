' Selects one contact or a list of contacts for an optional customer id, with a flag that also
' takes in the customer's partner contacts.
Imports System.Collections.Generic
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectCustomerContactPersonCommand

        Function GetContactPerson(ByVal customerId As Guid?, includePartnerContacts As Boolean) As Contact

        Function GetContactPersons(ByVal customerId As Guid?, includePartnerContacts As Boolean) As IList(Of Contact)

    End Interface
End Namespace
