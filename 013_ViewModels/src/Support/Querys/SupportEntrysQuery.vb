Imports Models.Support
Imports Models.Repositories
Imports System.Linq.Expressions
Imports HumanResourcesEnums

Namespace Support.Querys

    ''' <summary>
    ''' The support entries of the chosen businesses, departments, projects, task types, creators
    ''' and editors that were created from the start day to the end day, both included.
    ''' </summary>
    Public Class SupportEntrysQuery
        Implements IQuery(Of SupportEntry)

        ''' <summary>
        ''' Each list acts as a whitelist: an entry passes only when its value appears in every one
        ''' of them, so an empty list lets no entry through.
        ''' </summary>
        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _projects As IEnumerable(Of Guid)
        Private _taskTyps As IEnumerable(Of TaskArten)
        Private _creators As IEnumerable(Of Guid)
        Private _editors As IEnumerable(Of Guid)
        Private _startDate As Date
        Private _endDate As Date

        Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), projects As IEnumerable(Of Guid), taskTyps As IEnumerable(Of TaskArten), creators As IEnumerable(Of Guid), editors As IEnumerable(Of Guid), startDate As Date, endDate As Date)
            _businesses = businesses
            _departments = departments
            _projects = projects
            _taskTyps = taskTyps
            _creators = creators
            _editors = editors
            ' The time of day is dropped, so the start bound is midnight of its day and is
            ' inclusive.
            _startDate = startDate.Date
            ' The end moves to midnight after its day and serves as an exclusive bound, so an end
            ' of 17:30 becomes 00:00 of the next day and any entry created on the end day still
            ' passes.
            _endDate = endDate.Date.AddDays(1)
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of SupportEntry, Boolean)) Implements IQuery(Of SupportEntry).AsExpression
            ' CreationDay is tested against the half-open range from _startDate up to, but not
            ' including, _endDate.
            Return Function(x) _businesses.Contains(x.BusinessUID) _
                    AndAlso _departments.Contains(x.DepartmentUID) _
                    AndAlso _projects.Contains(x.ProjectUID) _
                    AndAlso _taskTyps.Contains(x.TaskTyp) _
                    AndAlso _creators.Contains(x.CreatorUID) _
                    AndAlso _editors.Contains(If(x.EditorUID, Guid.Empty)) _
                    AndAlso x.CreationDay >= _startDate AndAlso x.CreationDay < _endDate
        End Function
    End Class

End Namespace
