' Keeps employment records in a database through Entity Framework contexts and holds additions,
' edits and deletions in memory until they are saved. Add, MarkAsChanged and Delete only record
' items in three pending sets. GetItem and GetItems lay those pending items over the stored rows,
' so readers see unsaved work. SaveChanges turns the sets into entity updates, removals and
' inserts on one context, commits them and then empties the sets. Each operation gets its own
' short-lived context from the factory given to the constructor, and no context is held between
' calls.
Imports Models.Employments
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports DynamicInterfaceProxy

Namespace Employments

Partial Public Class EmploymentsRepository
    Implements IGenericRepository(Of Employment), Models.Employments.IEmploymentsRepository

#Region "Constructor"

    ''' <summary>
    ''' The factory is invoked once per read or save, and each context it returns is disposed at the
    ''' end of that call, so it has to produce a new context every time.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))

        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

        _contextFactory = contextFactory

    End Sub

#End Region

#Region "Fields"

    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Pending edits to items already in storage. MarkAsChanged skips items that are pending as new
    ''' or pending deletion, and Delete removes an item from this set.
    ''' </summary>
    Private _changedEmployments As New HashSet(Of Employment)
    ''' <summary>
    ''' Deletions are kept by id rather than by object, so a stored row can be deleted through any
    ''' instance carrying its EmploymentUID.
    ''' </summary>
    Private _deletedEmployments As New HashSet(Of Guid)
    ''' <summary>
    ''' Items to insert. Deleting one of these before saving drops it from this set, so no stored
    ''' row is touched.
    ''' </summary>
    Private _newEmployments As New HashSet(Of Employment)

#End Region

#Region "Methods"

    Public Sub Add(item As Employment) Implements IGenericRepository(Of Employment).Add, IEmploymentsRepository.Add

        ' Null items are ignored, and an item already pending as new is left as it is.
        If item Is Nothing OrElse _newEmployments.Contains(item) Then Return

        _newEmployments.Add(item)

    End Sub

    Public Sub Delete(item As Employment) Implements IGenericRepository(Of Employment).Delete, IEmploymentsRepository.Delete

        ' Deleting an id that is already pending deletion does nothing.
        If item Is Nothing OrElse _deletedEmployments.Contains(item.EmploymentUID) Then Return

        ' An item that was only added in memory has no stored row, so it is just forgotten. For
        ' example, Add(x) followed by Delete(x) leaves x in none of the sets, and nothing is saved
        ' for it.
        If _newEmployments.Contains(item) Then
            _newEmployments.Remove(item)
        Else
            _deletedEmployments.Add(item.EmploymentUID)
        End If

        ' The pending edit is discarded so SaveChangedEmployments does not update a row that is
        ' being removed.
        _changedEmployments.Remove(item)

    End Sub

    Public Sub MarkAsChanged(item As Employment) Implements IGenericRepository(Of Employment).MarkAsChanged, IEmploymentsRepository.MarkAsChanged

        ' Items pending as new need no separate tracking because the insert reads the object's
        ' current values at save time. Items pending deletion are ignored because their row will
        ' be removed.
        If item Is Nothing OrElse _changedEmployments.Contains(item) OrElse _newEmployments.Contains(item) OrElse _deletedEmployments.Contains(item.EmploymentUID) Then Return

        _changedEmployments.Add(item)

    End Sub

    Public Function GetItem(id As Guid) As Employment Implements IGenericRepository(Of Employment).GetItem

        Dim result As Employment

        ' Pending in-memory versions take precedence over the stored row. The database is queried
        ' only when neither set holds the id and the id is not pending deletion.
        result = _changedEmployments.FirstOrDefault(Function(x) x.EmploymentUID = id)

        ' A new item is found here by id even though it has not been saved yet.
        If result Is Nothing Then result = _newEmployments.FirstOrDefault(Function(x) x.EmploymentUID = id)

        ' An id pending deletion yields Nothing without touching the database.
        If result Is Nothing AndAlso Not _deletedEmployments.Contains(id) Then
            Using context = _contextFactory.Invoke()
                ' FirstOrDefault runs the query inside the Using, before the context is disposed.
                result = GetEmployments(context).FirstOrDefault(Function(x) x.EmploymentUID = id)
            End Using
        End If

        Return result

    End Function

    Public Function GetItems(query As IQuery(Of Employment)) As IEnumerable(Of Employment) Implements IGenericRepository(Of Employment).GetItems

        If query Is Nothing Then Throw New ArgumentNullException("query")

        Dim result As IEnumerable(Of Employment)

        Using context = _contextFactory.Invoke()

            ' With nothing pending, the whole filter runs in the database.
            If _changedEmployments.Count = 0 AndAlso _deletedEmployments.Count = 0 AndAlso _newEmployments.Count = 0 Then

                ' ToList materialises the results while the context is still open. A deferred
                ' query returned past the Using would fail when enumerated on the disposed
                ' context.
                result = GetEmployments(context).Where(query.AsExpression()).ToList()

            Else

                result = GetEmploymentsWithCache(context, query)

            End If

        End Using

        Return result

    End Function

    ''' <summary>
    ''' Overlays pending work on the stored rows. Stored rows whose ids are edited or deleted are
    ''' excluded in the database query. The in-memory edited and new items are then filtered with
    ''' the same expression and appended. For example, with stored rows A, B and C, where B is
    ''' edited, C is deleted and D is added, the stored part yields only A. The appended part holds
    ''' the edited B and D, each kept only if it matches the query. Stored rows come first in the
    ''' result.
    ''' </summary>
    Private Function GetEmploymentsWithCache(context As Entities, query As IQuery(Of Employment)) As IEnumerable(Of Employment)

        ' The id list is captured by the query below, where Contains is translated into an SQL IN
        ' filter.
        Dim cachedIds = _changedEmployments.Select(Function(x) x.EmploymentUID).Union(_deletedEmployments)

        Dim result = GetEmployments(context).Where(Function(x) Not cachedIds.Contains(x.EmploymentUID)).Where(query.AsExpression()).ToList()

        ' AsQueryable lets the same expression tree be evaluated over the in-memory objects.
        result.AddRange(_changedEmployments.Union(_newEmployments).AsQueryable().Where(query.AsExpression()))

        Return result

    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of Employment).ClearChanges, IEmploymentsRepository.ClearChanges

        _changedEmployments.Clear()
        _deletedEmployments.Clear()
        _newEmployments.Clear()

    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of Employment).SaveChanges, IEmploymentsRepository.SaveChanges

        ' With nothing pending, no context is created.
        If _changedEmployments.Count = 0 AndAlso _deletedEmployments.Count = 0 AndAlso _newEmployments.Count = 0 Then Return

        Using context = _contextFactory.Invoke()

            ' Opening the connection explicitly keeps one connection for the lookups in the
            ' staging methods and the final commit, instead of the context opening and closing it
            ' per command.
            context.Database.Connection.Open()

            SaveChanges(context)

            ' All staged updates, removals and inserts are committed by this single call.
            context.SaveChanges()

            ' The sets are cleared only after the commit returns. If staging or the commit throws,
            ' the pending work stays for another attempt.
            ClearChanges()

        End Using

    End Sub

    ''' <summary>
    ''' Stages pending work on a caller's context without committing it or clearing the sets, so it
    ''' can be combined with other work. The caller then has to call the context's SaveChanges and
    ''' this class's ClearChanges, or the same work is staged again on the next save. Edits are
    ''' staged before deletions, and deletions before insertions.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)

        If _changedEmployments.Count > 0 Then SaveChangedEmployments(context)

        If _deletedEmployments.Count > 0 Then SaveDeletedEmployments(context)

        If _newEmployments.Count > 0 Then SaveNewEmployments(context)

    End Sub

    ''' <summary>
    ''' Loads the stored rows for all edited ids in one query and copies each edited item's values
    ''' onto its tracked row. The context's change tracking writes them at commit. Edited items
    ''' whose row no longer exists are skipped.
    ''' </summary>
    Private Sub SaveChangedEmployments(context As Entities)

        Dim employmentsIds = _changedEmployments.Select(Function(x) x.EmploymentUID)
        Dim changedEmployments = context.ADR_BeschäftigungenSet.Where(Function(x) employmentsIds.Contains(x.BeschäftigungUID)).ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)
        Dim employmentEntry As ADR_Beschäftigungen = Nothing
        Dim empoymentLimits As EmploymentLimits

        For Each employment In _changedEmployments
            If changedEmployments.TryGetValue(employment.EmploymentUID, employmentEntry) Then

                ' When an item has no limits, the limit columns receive the values of a fresh
                ' EmploymentLimits.
                empoymentLimits = If(employment.Limits, New EmploymentLimits())

                With employmentEntry

                    .BeschäftigungId = employment.EmploymentNumber
                    .Bezeichnung = employment.Name
                    .Bis = employment.EmploymentEnd
                    .FirmaUID = employment.CompanyUID
                    .JahresstundenMax = empoymentLimits.YearlyHoursMaximum
                    .JahresstundenMin = empoymentLimits.YearlyHoursMinimum
                    .JahrestageMax = empoymentLimits.YearlyDaysMaximum
                    .JahrestageMin = empoymentLimits.YearlyDaysMinimum
                    .KostenstelleUID = employment.CostCenterUID
                    .MitarbeitergruppeUID = employment.EmployeeGroupUID
                    .Mitarbeiterkategorie = employment.Category
                    .Mitarbeitertyp = employment.Type
                    .MonatsstundenMax = empoymentLimits.MonthlyHoursMaximum
                    .MonatsstundenMin = empoymentLimits.MonthlyHoursMinimum
                    .MonatstageMax = empoymentLimits.MonthlyDaysMaximum
                    .MonatstageMin = empoymentLimits.MonthlyDaysMinimum
                    .MonatsverdienstMax = empoymentLimits.MonthlySalaryMaximum
                    .MonatsverdienstMin = empoymentLimits.MonthlySalaryMinimum
                    .Notiz = employment.Note
                    .ProbeBis = employment.EmploymentTestEnd
                    .ProbeVon = employment.EmploymentTestStart
                    .StammabteilungUID = employment.DepartmentUID
                    .StammarbeitsplatzUID = employment.WorkplaceUID
                    .StammbetriebUID = employment.BusinessUID
                    .StammtätigkeitUID = employment.ActivityUID
                    .Status = employment.State
                    .Von = employment.EmploymentStart
                    .WochenstundenMax = empoymentLimits.WeeklyHoursMaximum
                    .WochenstundenMin = empoymentLimits.WeeklyHoursMinimum
                    .WochentageMax = empoymentLimits.WeeklyDaysMaximum
                    .WochentageMin = empoymentLimits.WeeklyDaysMinimum

                End With
            End If
        Next

    End Sub

    Private Sub SaveDeletedEmployments(context As Entities)

        ' Rows are loaded first so RemoveRange receives tracked entities. Ids with no stored row
        ' are not found and are ignored.
        context.ADR_BeschäftigungenSet.RemoveRange(context.ADR_BeschäftigungenSet.Where(Function(x) _deletedEmployments.Contains(x.BeschäftigungUID)).ToList())

    End Sub

    Private Sub SaveNewEmployments(context As Entities)

        ' Each item is paired with its limits, defaulting to a fresh EmploymentLimits, so the
        ' initializer below reads both from one element.
        Dim employments = _newEmployments.Select(Function(employment) New With {.employment = employment, .limits = If(employment.Limits, New EmploymentLimits())})

        Dim employmentEntities = employments.Select(Function(x) New ADR_Beschäftigungen() With {
                                                        .BeschäftigungUID = x.employment.EmploymentUID,
                                                        .BeschäftigungId = x.employment.EmploymentNumber,
                                                        .Bezeichnung = x.employment.Name,
                                                        .Bis = x.employment.EmploymentEnd,
                                                        .FirmaUID = x.employment.CompanyUID,
                                                        .JahresstundenMax = x.limits.YearlyHoursMaximum,
                                                        .JahresstundenMin = x.limits.YearlyHoursMinimum,
                                                        .JahrestageMax = x.limits.YearlyDaysMaximum,
                                                        .JahrestageMin = x.limits.YearlyDaysMinimum,
                                                        .KostenstelleUID = x.employment.CostCenterUID,
                                                        .MitarbeitergruppeUID = x.employment.EmployeeGroupUID,
                                                        .Mitarbeiterkategorie = x.employment.Category,
                                                        .Mitarbeitertyp = x.employment.Type,
                                                        .MitarbeiterUID = x.employment.EmployeeUID,
                                                        .MonatsstundenMax = x.limits.MonthlyHoursMaximum,
                                                        .MonatsstundenMin = x.limits.MonthlyHoursMinimum,
                                                        .MonatstageMax = x.limits.MonthlyDaysMaximum,
                                                        .MonatstageMin = x.limits.MonthlyDaysMinimum,
                                                        .MonatsverdienstMax = x.limits.MonthlySalaryMaximum,
                                                        .MonatsverdienstMin = x.limits.MonthlySalaryMinimum,
                                                        .Notiz = x.employment.Note,
                                                        .ProbeBis = x.employment.EmploymentTestEnd,
                                                        .ProbeVon = x.employment.EmploymentTestStart,
                                                        .StammabteilungUID = x.employment.DepartmentUID,
                                                        .StammarbeitsplatzUID = x.employment.WorkplaceUID,
                                                        .StammbetriebUID = x.employment.BusinessUID,
                                                        .StammtätigkeitUID = x.employment.ActivityUID,
                                                        .Status = x.employment.State,
                                                        .Von = x.employment.EmploymentStart,
                                                        .WochenstundenMax = x.limits.WeeklyHoursMaximum,
                                                        .WochenstundenMin = x.limits.WeeklyHoursMinimum,
                                                        .WochentageMax = x.limits.WeeklyDaysMaximum,
                                                        .WochentageMin = x.limits.WeeklyDaysMinimum
                                                     })

        ' AddRange enumerates the deferred projection and builds one entity per pending item,
        ' keyed by the item's EmploymentUID.
        context.ADR_BeschäftigungenSet.AddRange(employmentEntities)

    End Sub

    ''' <summary>
    ''' The stored employments with their limits; the query runs when the caller enumerates it.
    ''' </summary>
    Private Function GetEmployments(context As Entities) As IQueryable(Of Employment)
        ' The member initializers are translated into SQL as part of the query rather than run as
        ' code, and the Where filters added by GetItem and GetItems join that same SQL.
        Return context.ADR_BeschäftigungenSet.Select(Function(x) New Employment With {
            .EmploymentUID = x.BeschäftigungUID,
            .EmploymentNumber = x.BeschäftigungId,
            .Name = x.Bezeichnung,
            .EmploymentEnd = x.Bis,
            .CompanyUID = x.FirmaUID,
            .CostCenterUID = x.KostenstelleUID,
            .EmployeeGroupUID = x.MitarbeitergruppeUID,
            .Category = x.Mitarbeiterkategorie,
            .Type = x.Mitarbeitertyp,
            .EmployeeUID = x.MitarbeiterUID,
            .Note = x.Notiz,
            .EmploymentTestEnd = x.ProbeBis,
            .EmploymentTestStart = x.ProbeVon,
            .DepartmentUID = x.StammabteilungUID,
            .WorkplaceUID = x.StammarbeitsplatzUID,
            .BusinessUID = x.StammbetriebUID,
            .ActivityUID = x.StammtätigkeitUID,
            .State = x.Status,
            .EmploymentStart = x.Von,
            .Limits = New EmploymentLimits With {
                .YearlyHoursMaximum = x.JahresstundenMax,
                .YearlyHoursMinimum = x.JahresstundenMin,
                .YearlyDaysMaximum = x.JahrestageMax,
                .YearlyDaysMinimum = x.JahrestageMin,
                .MonthlyHoursMaximum = x.MonatsstundenMax,
                .MonthlyHoursMinimum = x.MonatsstundenMin,
                .MonthlyDaysMaximum = x.MonatstageMax,
                .MonthlyDaysMinimum = x.MonatstageMin,
                .MonthlySalaryMaximum = x.MonatsverdienstMax,
                .MonthlySalaryMinimum = x.MonatsverdienstMin,
                .WeeklyHoursMaximum = x.WochenstundenMax,
                .WeeklyHoursMinimum = x.WochenstundenMin,
                .WeeklyDaysMaximum = x.WochentageMax}})
    End Function

#End Region

End Class

End Namespace
