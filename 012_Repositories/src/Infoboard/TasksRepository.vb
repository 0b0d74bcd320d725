' Keeps pending inserts, updates and deletes of Task items in three in-memory sets and writes them
' to the database in one batch. Add, MarkAsChanged and Delete only record items. GetItem and
' GetItems lay these pending changes over the stored rows, so callers see unsaved edits.
' SaveChanges applies the sets to a fresh context, commits and clears them; ClearChanges drops
' them without writing.
Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
Partial Public Class TasksRepository
    Implements IGenericRepository(Of Task)

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Edited items whose stored rows get overwritten on save; their in-memory version replaces the
    ''' stored row in reads.
    ''' </summary>
    Private ReadOnly _changedTasks As New HashSet(Of Task)
    ''' <summary>
    ''' Deleted items are kept by id only, because the stored row is removed by key.
    ''' </summary>
    Private ReadOnly _deletedTasks As New HashSet(Of Guid)
    Private ReadOnly _newTasks As New HashSet(Of Task)

    Public Sub Add(item As Task) Implements IGenericRepository(Of Task).Add
        ' Nothing and items already pending insert are ignored.
        If item Is Nothing OrElse _newTasks.Contains(item) Then Exit Sub

        _newTasks.Add(item)
    End Sub

    Public Sub Delete(item As Task) Implements IGenericRepository(Of Task).Delete
        If item Is Nothing Then Exit Sub

        ' An item that was only added is simply forgotten; one that may exist in the database is
        ' recorded for removal by id.
        If _newTasks.Contains(item) Then
            _newTasks.Remove(item)
        Else
            _deletedTasks.Add(item.TaskUID)
        End If

        ' A deleted item's edits must not be written back, so it leaves the changed set too.
        _changedTasks.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As Task) Implements IGenericRepository(Of Task).MarkAsChanged
        If item Is Nothing OrElse _changedTasks.Contains(item) Then Exit Sub

        _changedTasks.Add(item)
    End Sub

    Private Function GetItem(id As Guid) As Task Implements IGenericRepository(Of Task).GetItem
        ' Lookup order is deleted, changed, new, then database, so an unsaved edit or delete wins
        ' over the stored row.
        If _deletedTasks.Contains(id) Then Return Nothing
        Dim result = _changedTasks.FirstOrDefault(Function(x) x.TaskUID = id)
        If result Is Nothing Then result = _newTasks.FirstOrDefault(Function(x) x.TaskUID = id)
        If result Is Nothing Then
            Using entities = _contextFactory.Invoke
                result = GetTasks(entities).FirstOrDefault(Function(x) x.TaskUID = id)
            End Using
        End If
        Return result
    End Function

    Private Function GetItems(query As IQuery(Of Task)) As IEnumerable(Of Task) Implements IGenericRepository(Of Task).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Using entities = _contextFactory.Invoke
            entities.SetAsReadOnly

            ' Stored rows of changed tasks are left out because their edited copies are added
            ' below. For example, take stored A and B, with A edited, B deleted and C new: the
            ' database part yields neither, and the memory part adds edited A and C.
            Dim deletedUids = _changedTasks.Select(Function(x) x.TaskUID).Union(_deletedTasks)

            ' Both filters run in the database, with the local id list sent as part of the query.
            Dim result As New List(Of Task)(GetTasks(entities).Where(Function(x) Not deletedUids.Contains(x.TaskUID)).Where(query.AsExpression))
            ' AsQueryable lets the same query expression filter the in-memory items, and Union
            ' keeps an item that is both changed and new only once.
            result.AddRange(_changedTasks.Union(_newTasks).Where(Function(x) Not (_deletedTasks.Contains(x.TaskUID))).AsQueryable.Where(query.AsExpression))

            Return result
        End Using
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of Task).ClearChanges
        _changedTasks.Clear()
        _deletedTasks.Clear()
        _newTasks.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of Task).SaveChanges
        ' Nothing pending means no context is opened at all.
        If _changedTasks.Count = 0 AndAlso _deletedTasks.Count = 0 AndAlso _newTasks.Count = 0 Then Exit Sub

        Using entities = _contextFactory.Invoke
            entities.Database.Connection.Open
            ' Stages every pending change on this context before a single commit.
            SaveChanges(entities)
            entities.SaveChanges
            ' The sets are cleared only after the commit succeeds, so a failed save leaves them
            ' for another attempt.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Only stages changes and does not commit or clear them, so a caller can commit them together
    ''' with other work on its own context.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedTasks.Count > 0 Then SaveChangedTasks(context)
        If _deletedTasks.Count > 0 Then SaveDeletedTasks(context)
        If _newTasks.Count > 0 Then SaveNewTasks(context)
    End Sub

    Private Sub SaveChangedTasks(context As Entities)
        Dim uids = _changedTasks.Select(Function(x) x.TaskUID)
        ' Loads only the rows for the changed ids, keyed by id for the lookup below.
        Dim specifiedTasks = context.TasksSet.Where(Function(x) uids.Contains(x.TaskUID)).ToDictionary(Function(x) x.TaskUID, Function(x) x)

        Dim dbTask As Tasks = Nothing
        For Each changedTask In _changedTasks
            ' A changed task with no stored row is skipped silently.
            If specifiedTasks.TryGetValue(changedTask.TaskUID, dbTask) Then
                dbTask.AbteilungUID = changedTask.DepartmentUID
                dbTask.BetriebUID = changedTask.BusinessUID
                dbTask.Farbe = changedTask.Color
                dbTask.Fälligkeit = changedTask.Deadline
                dbTask.StatusUID = changedTask.StateUID
                dbTask.RTFText = changedTask.Text
                dbTask.Titel = changedTask.Title
            End If
        Next
    End Sub

    Private Sub SaveDeletedTasks(context As Entities)
        ' The matching rows are loaded first, because RemoveRange works on tracked entities.
        context.TasksSet.RemoveRange(context.TasksSet.Where(Function(x) _deletedTasks.Contains(x.TaskUID)).ToList)
    End Sub

    Private Sub SaveNewTasks(context As Entities)
        ' The id comes from the caller's item, and the lazy Select is enumerated by AddRange.
        Dim newDbTasks = _newTasks.Select(Function(x) New Tasks With {
                                              .AbteilungUID = x.DepartmentUID,
                                              .BetriebUID = x.BusinessUID,
                                              .Farbe = x.Color,
                                              .Fälligkeit = x.Deadline,
                                              .StatusUID = x.StateUID,
                                              .RTFText = x.Text,
                                              .TaskUID = x.TaskUID,
                                              .Titel = x.Title
                                          })
        context.TasksSet.AddRange(newDbTasks)
    End Sub

    ''' <summary>
    ''' The stored rows as Task items with their state's name, icon and internal value; the query
    ''' runs when the caller enumerates it.
    ''' </summary>
    Private Function GetTasks(context As Entities) As IQueryable(Of Task)
        ' The group join with DefaultIfEmpty keeps tasks whose state is missing; StateInternal
        ' then falls back to 0.
        Return From x In context.TasksSet
               Group Join s In context.StatuswerteSet On x.StatusUID Equals s.StatusUID Into states = Group
               From state In states.DefaultIfEmpty()
               Select New Task With {
            .DepartmentUID = x.AbteilungUID,
            .BusinessUID = x.BetriebUID,
            .Color = x.Farbe,
            .Deadline = x.Fälligkeit,
            .StateUID = x.StatusUID,
            .StateName = state.Bezeichnung,
            .StateIcon = state.Symbole.SymbolKlein,
            .StateInternal = CType(If(state Is Nothing, 0, state.InternerWert), HumanResourcesEnums.AufgabenStatusInternals),
            .Text = x.RTFText,
            .TaskUID = x.TaskUID,
            .Title = x.Titel}
    End Function
End Class
End Namespace
