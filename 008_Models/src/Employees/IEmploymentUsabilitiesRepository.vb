' Declares loading usabilities for one employment or for several, returned as a list. Employment
' defaults are included unless the flag is passed as False.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Employees
Public Interface IEmploymentUsabilitiesRepository

    Function GetEmploymentUsabilities(ByVal employmentId As Guid, Optional includeEmploymentDefaults As Boolean = True) As IList(Of EmploymentUsability)
    Function GetEmploymentUsabilities(ByVal employmentIds As IEnumerable(Of Guid), Optional includeEmploymentDefaults As Boolean = True) As IList(Of EmploymentUsability)

End Interface
End Namespace
