' Filters support entries: the constructor stores the allowed businesses, departments, task types,
' states, editors, markers and a date range, and AsExpression turns them into one predicate that
' every criterion must pass.
Imports Models.Support
Imports Models.Repositories
Imports System.Linq.Expressions
Imports HumanResourcesEnums

Namespace Support.Querys

    Public Class SupportBoardQuery
        Implements IQuery(Of SupportEntry)

        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _taskTyps As IEnumerable(Of TaskArten)
        ''' <summary>
        ''' Unlike editors and markers, these four sets are stored as given, not replaced when null;
        ''' an empty set lets no entry through.
        ''' </summary>
        Private _states As IEnumerable(Of Guid)
        Private _startDate As Date
        Private _endDate As Date
        Private _editors As IEnumerable(Of Guid)
        Private _markers As IEnumerable(Of TaskMarkierungen)

        Sub New(Businesses As IEnumerable(Of Guid), Departments As IEnumerable(Of Guid), TaskTyps As IEnumerable(Of TaskArten), States As IEnumerable(Of Guid), StartDate As Date, EndDate As Date, editors As IEnumerable(Of Guid), markers As IEnumerable(Of TaskMarkierungen))
            _businesses = Businesses
            _departments = Departments
            _taskTyps = TaskTyps
            _startDate = StartDate
            _states = States
            ' Stretches the end to 23:59 of that day, so a midnight value still admits entries
            ' ending during that day.
            _endDate = EndDate.AddHours(23).AddMinutes(59)
            ' A null editor set becomes empty, which lets no entry pass the editor check.
            _editors = If(editors, New Guid() {})
            _markers = If(markers, New TaskMarkierungen() {})
        End Sub

        ''' <summary>
        ''' Missing state or editor maps to Guid.Empty, so such entries pass only if Guid.Empty is
        ''' in that set.
        ''' </summary>
        Public Function AsExpression() As Expression(Of Func(Of SupportEntry, Boolean)) Implements IQuery(Of SupportEntry).AsExpression
            ' Entries without a start date never pass. Entries without an end date pass only if
            ' they start at or before the stretched end date.
            Return Function(x) _businesses.Contains(x.BusinessUID) _
                    AndAlso _departments.Contains(x.DepartmentUID) _
                    AndAlso _taskTyps.Contains(x.TaskTyp) _
                    AndAlso If(x.StartDate.HasValue, x.StartDate.Value >= _startDate, False) _
                    AndAlso If(x.EndDate.HasValue, x.EndDate.Value <= _endDate, If(x.StartDate.HasValue, x.StartDate.Value <= _endDate, False)) _
                    AndAlso _states.Contains(If(x.StateUID.HasValue, x.StateUID.Value, Guid.Empty)) _
                    AndAlso _editors.Contains(If(x.EditorUID, Guid.Empty)) _
                    AndAlso _markers.Contains(x.Mark)
        End Function
    End Class

End Namespace
