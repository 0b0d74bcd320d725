' Picks one CustomerSearchResult out of the given search results and returns it.
Imports System.Collections.Generic
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectCustomerResultCommand

        Function SelectResult(results As IEnumerable(Of CustomerSearchResult)) As CustomerSearchResult

    End Interface
End Namespace
