' Gathers criteria for selecting work times: an optional date range, id and enum lists, and flags
' for breaks and deleted entries.
Imports HumanResourcesEnums

Namespace Worktimes
Public Class WorktimesFilter
    Public Property StartDate As Nullable(Of Date)
    Public Property EndDate As Nullable(Of Date)
    ''' <summary>
    ''' Typed as IEnumerable, so any sequence can be assigned; unset lists stay Nothing.
    ''' </summary>
    Public Property BusinessIds As IEnumerable(Of Guid)
    Public Property DepartmentIds As IEnumerable(Of Guid)
    Public Property StampStates As IEnumerable(Of ZeitenStatusEinsatz)
    Public Property EmployeeCategories As IEnumerable(Of MitarbeiterKategorie)
    Public Property EmployeeStates As IEnumerable(Of Beschäftigungsstatus)
    Public Property GetBreaks As Boolean
    Public Property GetBreaksByWorktimes As Boolean
    Public Property GetDeleted As Boolean
    ''' <summary>
    ''' When set, these nullable ids narrow the selection to one event or employment.
    ''' </summary>
    Public Property EventId As Nullable(Of Guid)
    Public Property DateFilterTyp As DateFilterTyp
    Public Property EmploymentId As Nullable(Of Guid)
End Class
End Namespace
