' Declares employment lookups: all employments, by id or ids, through an IQuery, by team ids, by
' business and department ids on a given day, or by source type and source id.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Employees

Public Interface IEmploymentsRepository
    Function GetEmployments(ByVal employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of Employment)
    ''' <summary>
    ''' Both this overload and the source overload take ids to exclude; here they are required,
    ''' while in the source overload they are optional.
    ''' </summary>
    Function GetEmployments(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal day As Date, ByVal exclude As IEnumerable(Of Guid)) As IList(Of Employment)
    Function GetEmployments(ByVal query As IQuery(Of Employment)) As IEnumerable(Of Employment)
    Function GetEmployment(ByVal id As Guid) As Employment
    Function GetEmployments() As IEnumerable(Of Employment)
    Function GetEmployments(ByVal sourceTyp As EmploymentSourceTyp, ByVal sourceId As Guid, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of Employment)
    Function GetTeamsEmployments(ByVal teamIds As IEnumerable(Of Guid)) As IEnumerable(Of Employment)
End Interface

End Namespace
