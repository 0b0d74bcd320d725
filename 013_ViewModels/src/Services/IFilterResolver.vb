' Returns the Guids of businesses, companies and departments as three separate sequences.
Imports System.Collections.Generic

Namespace Services
    Public Interface IFilterResolver

        Function GetBusinesses() As IEnumerable(Of Guid)
        Function GetCompanies() As IEnumerable(Of Guid)
        Function GetDepartments() As IEnumerable(Of Guid)

    End Interface
End Namespace
