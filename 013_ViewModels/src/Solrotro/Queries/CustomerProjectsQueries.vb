Imports HumanResourcesEnums
Imports Models.CustomerManagement
Imports Models.Pins
Imports Models.Repositories
Imports Models.Solrotro

Namespace Solrotro.Queries
    ''' <summary>
    ''' Pins on customer projects of the given pin types, set by the given employments.
    ''' </summary>
    Public Class CustomerProjectPinQuery
        Implements IQuery(Of Pin)

        ''' <summary>
        ''' Pin type ids the expression admits; a Nothing argument becomes an empty array, so such a
        ''' query matches no pin at all instead of failing.
        ''' </summary>
        Private ReadOnly _pinTypeIds As IEnumerable(Of Guid)
        Private ReadOnly _employmentIds As IEnumerable(Of Guid)

        Public Sub New(pinTypeIds As IEnumerable(Of Guid), employmentIds As IEnumerable(Of Guid))
            _pinTypeIds = If(pinTypeIds, New Guid() {})
            _employmentIds = If(employmentIds, New Guid() {})
        End Sub

        Public Function AsExpression() As Expressions.Expression(Of Func(Of Pin, Boolean)) Implements IQuery(Of Pin).AsExpression
            ' All four conditions must hold, and HasValue guards the Value read, so a pin without
            ' a TypUID is excluded. For example, a customer project pin whose TypUID and
            ' CreatorUID are both in the lists matches, while the same pin with another type does
            ' not.
            Return Function(s) s.LinkTyp = PinLinkTyp.KundenProjekt AndAlso s.TypUID.HasValue AndAlso _pinTypeIds.Contains(s.TypUID.Value) AndAlso _employmentIds.Contains(s.CreatorUID)
        End Function
    End Class

    ''' <summary>
    ''' Customer projects of the given customers, states, categories and groups; with pinned
    ''' projects given, only those.
    ''' </summary>
    Public Class CustomerProjectsQuery
        Implements IQuery(Of CustomerProject)

        Private ReadOnly _customerIds As IEnumerable(Of Guid)
        Private ReadOnly _stateIds As IEnumerable(Of Guid?)
        Private ReadOnly _pinnedProjectIds As IEnumerable(Of Guid)
        Private ReadOnly _categoryIds As IEnumerable(Of Guid?)
        Private ReadOnly _groupIds As IEnumerable(Of Guid?)

        ''' <summary>
        ''' ToList reads each sequence once at construction, so the expression tests against fixed
        ''' lists. Unlike the pin query, a Nothing argument here throws rather than turning into an
        ''' empty list.
        ''' </summary>
        Public Sub New(customerIds As IEnumerable(Of Guid), stateIds As IEnumerable(Of Guid?), pinnedProjectIds As IEnumerable(Of Guid), categoryIds As IEnumerable(Of Guid?), groupIds As IEnumerable(Of Guid?))
            _customerIds = customerIds.ToList
            _stateIds = stateIds.ToList
            _pinnedProjectIds = pinnedProjectIds.ToList
            _categoryIds = categoryIds.ToList
            _groupIds = groupIds.ToList
        End Sub

        Public Function AsExpression() As Expressions.Expression(Of Func(Of CustomerProject, Boolean)) Implements IQuery(Of CustomerProject).AsExpression
            ' Any is evaluated once, outside the lambda, so the expression captures only a
            ' Boolean. With no pinned ids the last clause is always true; with pinned ids {A},
            ' only project A can pass, and only if it also meets the other four filters.
            Dim anyPinned = _pinnedProjectIds.Any
            Return Function(s) _customerIds.Contains(s.CustomerUID) AndAlso _stateIds.Contains(s.StateUID) AndAlso _categoryIds.Contains(s.CategoryUID) AndAlso _groupIds.Contains(s.GroupUID) AndAlso
                (Not anyPinned OrElse _pinnedProjectIds.Contains(s.ProjectUID))
        End Function
    End Class

    ''' <summary>
    ''' Project tasks of one editor in the given types (no type as Guid.Empty) and priorities.
    ''' </summary>
    Public Class ProjectTasksQueryEmployeeTasks
        Implements IQuery(Of ProjectTaskData)

        ''' <summary>
        ''' Protected so the team query below can reuse the same editor, type and priority values in
        ''' its own expression.
        ''' </summary>
        Protected ReadOnly EmploymentId As Guid
        Protected ReadOnly TypeIds As IEnumerable(Of Guid)
        Protected ReadOnly Priorities As IEnumerable(Of TaskPrioritäten)

        Public Sub New(employmentId As Guid, typeIds As IEnumerable(Of Guid), priorities As IEnumerable(Of TaskPrioritäten))
            Me.EmploymentId = employmentId
            Me.TypeIds = typeIds.ToList
            Me.Priorities = priorities.ToList
        End Sub

        Public Overridable Function AsExpression() As Expressions.Expression(Of Func(Of ProjectTaskData, Boolean)) Implements IQuery(Of ProjectTaskData).AsExpression
            ' A task without a TypeUID is tested as Guid.Empty, so it matches only when Guid.Empty
            ' is among TypeIds.
            Return Function(s) s.EditorUID = EmploymentId AndAlso TypeIds.Contains(If(s.TypeUID, Guid.Empty)) AndAlso Priorities.Contains(s.Priority)
        End Function
    End Class

    ''' <summary>
    ''' As ProjectTasksQueryEmployeeTasks, and the tasks of the editor's teams.
    ''' </summary>
    Public Class ProjectTasksQueryTeamTasks
        Inherits ProjectTasksQueryEmployeeTasks

        Private ReadOnly _teamIds As IEnumerable(Of Guid)

        Public Sub New(employmentId As Guid, teamIds As IEnumerable(Of Guid), typeIds As IEnumerable(Of Guid), priorities As IEnumerable(Of TaskPrioritäten))
            MyBase.New(employmentId, typeIds, priorities)
            ' A Nothing teamIds becomes an empty list, so the query then matches only the editor's
            ' own tasks. typeIds and priorities still go through the base ToList.
            _teamIds = If(teamIds, New Guid() {}).ToList
        End Sub

        Public Overrides Function AsExpression() As Expressions.Expression(Of Func(Of ProjectTaskData, Boolean))
            ' The parentheses join editor-or-team first, so the type and priority filters apply to
            ' team tasks too. A task with no TeamUID can match only through EditorUID.
            Return Function(s) (s.EditorUID = EmploymentId OrElse (s.TeamUID.HasValue AndAlso _teamIds.Contains(s.TeamUID.Value))) AndAlso TypeIds.Contains(If(s.TypeUID, Guid.Empty)) AndAlso Priorities.Contains(s.Priority)
        End Function
    End Class
End Namespace
