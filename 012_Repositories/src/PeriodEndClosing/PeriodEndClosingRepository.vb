' Stores period-end closings as rows of the tasks table and reads them back. Writes come from the
' pending added, changed and deleted lists kept by the base repository. SaveChanges(context) only
' stages work on a caller's context: it removes deleted rows, copies fields onto changed rows,
' then adds new rows, and nothing reaches the database until that context is saved. The
' parameterless SaveChanges does this on a fresh context, commits it, then clears the pending
' lists.
Imports DynamicInterfaceProxy.Extensions
Imports Lorvator.DataModels.HumanResources
Imports Models.PeriodEndClosing
Imports StringMethods

Namespace PeriodEndClosing

    ''' <summary>
    ''' Repository for period end closing.
    ''' </summary>
    ''' <remarks>
    ''' Not clearing changes may cause overflow by caching too many changes.
    ''' </remarks>
    Public Class PeriodEndClosingRepository
        Inherits RepositoryBase(Of Models.PeriodEndClosing.PeriodEndClosing)
        Implements IPeriodEndClosingRepository

        ''' <summary>
        ''' Each public operation calls this to get its own context, which is disposed when that
        ''' operation ends.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' The closing id becomes TaskUID, so later change and delete passes can find the row. The
        ''' fixed kind set here is what GetPeriodEndClosings filters on.
        ''' </summary>
        Private Sub SaveNew(context As Entities)
            context.TasksSet.AddRange(_added.Select(Function(cl) New Tasks With
            {
                .TaskUID = cl.PeriodEndClosingId,
                .AbteilungUID = cl.DepartmentId,
                .BetriebUID = cl.BusinessId,
                .ErstellerUID = cl.CreatorId,
                .ErstelltAm = cl.CreatedAt,
                .Titel = cl.Title,
                .Von = cl.From,
                .Bis = cl.Until,
                .Anzeigestatus = cl.State,
                .Art = HumanResourcesEnums.TaskArten.Periodenabschluss
            }))
        End Sub

        Private Sub SaveChanged(context As Entities)
            Dim changedIds = _changed.Select(Function(s) s.PeriodEndClosingId)

            ' Loads, in one query, only the stored rows whose ids are pending as changed. These
            ' tracked entities are then edited in place, so the context picks up the updates.
            Dim toSaveTasks As Dictionary(Of Guid, Tasks) = context.TasksSet.Where(Function(x) changedIds.Contains(x.TaskUID)).ToDictionary(Function(k) k.TaskUID, Function(v) v)

            Dim task As Tasks = Nothing

            For Each closing In _changed
                ' Closings with no stored row are skipped without error. If an id is queued twice,
                ' the later entry's values win.
                If toSaveTasks.TryGetValue(closing.PeriodEndClosingId, task) Then
                    With task
                        .AbteilungUID = closing.DepartmentId
                        .BetriebUID = closing.BusinessId
                        .ErstellerUID = closing.CreatorId
                        .ErstelltAm = closing.CreatedAt
                        .Titel = closing.Title
                        .Von = closing.From
                        .Bis = closing.Until
                        .Anzeigestatus = closing.State
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeleted(context As Entities)
            Dim deletedIds = _deleted.Select(Function(s) s.PeriodEndClosingId)

            ' Rows are matched by id in the database, so a closing that was never saved matches
            ' nothing.
            context.TasksSet.RemoveRange(context.TasksSet.Where(Function(s) deletedIds.Contains(s.TaskUID)))
        End Sub

        Public Overrides Sub SaveChanges()
            Using context = _contextFactory()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only after the commit succeeds, so if context.SaveChanges throws, the
                ' pending lists are kept.
                ClearChanges()
            End Using
        End Sub

        Public Overrides Sub SaveChanges(context As Entities)
            ' it shouldn't happen that a closing gets changed and deleted
            SaveDeleted(context)
            SaveChanged(context)
            SaveNew(context)
        End Sub

        Public Function GetPeriodEndClosings(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As IList(Of Models.PeriodEndClosing.PeriodEndClosing) Implements IPeriodEndClosingRepository.GetPeriodEndClosings
            Using context = _contextFactory()
                context.Database.Connection.Open()
                context.SetAsReadOnly()

                ' A missing list becomes empty, so Nothing for either filter gives an empty result
                ' rather than all closings. For example, businessIds {A} with departmentIds
                ' Nothing returns no rows.
                businessIds = If(businessIds, New Guid() {})
                departmentIds = If(departmentIds, New Guid() {})

                ' A row must match both a listed business and a listed department. ToList runs the
                ' query before the context is disposed.
                Return context.TasksSet _
                    .Where(Function(closing) closing.Art = HumanResourcesEnums.TaskArten.Periodenabschluss AndAlso businessIds.Contains(closing.BetriebUID) AndAlso departmentIds.Contains(closing.AbteilungUID)) _
                    .Select(Function(closing) New Models.PeriodEndClosing.PeriodEndClosing With
                    {
                        .BusinessId = closing.BetriebUID,
                        .CreatedAt = closing.ErstelltAm,
                        .CreatorId = closing.ErstellerUID,
                        .DepartmentId = closing.AbteilungUID,
                        .From = closing.Von.Value,
                        .PeriodEndClosingId = closing.TaskUID,
                        .State = CType(closing.Anzeigestatus, PeriodEndClosingState),
                        .Title = closing.Titel,
                        .Until = closing.Bis.Value
                    }).ToList()
            End Using
        End Function

    End Class

End Namespace
