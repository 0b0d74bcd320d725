' Declares adding and change marking for worktimes, with ClearChanges and SaveChanges. Worktimes
' are looked up by id, by a list of ids or by event. They can also be fetched by employment ids
' with state and date filters, or by business and department ids within a date range.
Imports System.Linq.Expressions
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace Employees
Public Interface IWorktimesRepository
    Sub Add(ByVal time As Worktime)
    Sub MarkAsChanged(ByVal time As Worktime)

    Function GetWorktime(ByVal id As Guid) As Worktime
    Function GetWorktimes(ByVal ids As IEnumerable(Of Guid)) As IList(Of Worktime)
    Function GetEventWorktimes(ByVal eventId As Guid) As IList(Of Worktime)
    ''' <summary>
    ''' getBreaks defaults to False and bookingDateAsFilter to True; getDeleted must be given here,
    ''' while the overload below defaults it to False.
    ''' </summary>
    Function GetWorktimes(ByVal employmentIds As IEnumerable(Of Guid), ByVal states As IEnumerable(Of ZeitenStatusEinsatz), ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal getDeleted As Boolean, Optional getBreaks As Boolean = False, Optional bookingDateAsFilter As Boolean = True) As IEnumerable(Of Worktime)
    Function GetWorktimes(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal intervalStart As Date, ByVal intervalEnd As Date, Optional getDeleted As Boolean = False) As IList(Of Worktime)

    Sub ClearChanges()
    Sub SaveChanges()
End Interface
End Namespace
