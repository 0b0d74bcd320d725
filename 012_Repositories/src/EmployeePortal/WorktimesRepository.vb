Imports Models
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeePortal
Imports Models.Repositories
Imports EmployeePortalModels = Models.EmployeePortal
Namespace EmployeePortal
    Partial Public Class WorktimesRepository : Implements IGenericReadOnlyRepository(Of Worktime, Guid)
        ''' <summary>
        ''' Holds a factory rather than a context, so each call creates and disposes its own context
        ''' and no context is shared between calls.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejecting a null factory here means the later Invoke calls can rely on it being set.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' The id is matched against WorktimeUID, which GetTimes fills from the stored ZeitUID.
        ''' </summary>
        Public Function GetItem(id As Guid) As EmployeePortalModels.Worktime Implements IGenericReadOnlyRepository(Of Worktime, Guid).GetItem
            Using context = _contextFactory.Invoke
                ' Returns Nothing when no worktime has this UID. The query runs before the context
                ' is disposed.
                Return GetTimes(context).FirstOrDefault(Function(x) x.WorktimeUID = id)
            End Using
        End Function

        ''' <summary>
        ''' The query's expression becomes a Where filter on the composed IQueryable, so the filter
        ''' is part of the query rather than applied to already loaded rows.
        ''' </summary>
        Public Function GetItems(query As IQuery(Of EmployeePortalModels.Worktime)) As IEnumerable(Of EmployeePortalModels.Worktime) Implements IGenericReadOnlyRepository(Of EmployeePortalModels.Worktime, Guid).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke
                ' ToList materializes the results while the context is still open. A null query is
                ' rejected above rather than returning every worktime.
                Return GetTimes(context).Where(query.AsExpression).ToList
            End Using
        End Function

        ''' <summary>
        ''' The stored worktimes with the names and colors of their activity, business, department
        ''' and workplace, where they have them.
        ''' </summary>
        Private Shared Function GetTimes(context As Entities) As IQueryable(Of EmployeePortalModels.Worktime)
            ' The Group Join and DefaultIfEmpty pairs are left outer joins, so every stored time
            ' appears even without a matching workplace or activity. Business and department are
            ' joined through the workplace's keys, not the time's, so a time with no workplace
            ' also gets no business or department. Missing lookups get color 0. The status is cast
            ' to the ZeitenStatusEinsatz enum. WorkedHoursNetto subtracts the break from the
            ' rounded hours: for example, GerundetStd 8.5 and Pausendauer 0.5 give 8. Nothing runs
            ' until a caller applies FirstOrDefault or ToList.
            Return From time In context.ADR_ZeitenSet
                   Group Join workplace In context.FST_ArbeitsplätzeSet On time.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID Into workplaces = Group
                   From workplace In workplaces.DefaultIfEmpty()
                   Group Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID Into businesses = Group
                   From business In businesses.DefaultIfEmpty()
                   Group Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID Into departments = Group
                   From department In departments.DefaultIfEmpty()
                   Group Join activity In context.FST_TätigkeitenSet On time.TätigkeitUID Equals activity.TätigkeitUID Into activities = Group
                   From activity In activities.DefaultIfEmpty()
                   Select New EmployeePortalModels.Worktime With {
                       .WorktimeUID = time.ZeitUID,
                       .Break = time.Pausendauer,
                       .Day = time.Buchungsdatum,
                       .EmploymentUID = time.BeschäftigungUID,
                       .IsDeleted = time.Storno,
                       .IsBreak = time.Pause,
                       .PlanStart = time.PlanVon,
                       .PlanEnd = time.PlanBis,
                       .State = CType(time.Status, HumanResourcesEnums.ZeitenStatusEinsatz),
                       .WorkStart = time.GerundetVon,
                       .WorkEnd = time.GerundetBis,
                       .WorkedHoursNetto = time.GerundetStd - time.Pausendauer,
                       .ActivityColor = If(activity Is Nothing, 0, activity.Farbe),
                       .ActivityName = activity.Bezeichnung,
                       .BusinessColor = If(business Is Nothing, 0, business.Farbe),
                       .BusinessName = business.Bezeichnung,
                       .DepartmentColor = If(department Is Nothing, 0, department.Farbe),
                       .DepartmentName = department.Bezeichnung,
                       .WorkplaceColor = If(workplace Is Nothing, 0, workplace.Farbe),
                       .WorkplaceName = workplace.Bezeichnung}
        End Function

    End Class
End Namespace
