' Buffers additions, edits and deletions of task template actions in memory and writes them to the
' database in one batch. Reads merge this pending state with the stored rows. GetItem and GetItems
' prefer pending changed or new items over stored ones and hide deleted IDs. The parameterless
' SaveChanges creates a context from the factory, queues updates, deletes and inserts on it,
' commits, and then clears the pending sets. ClearChanges discards pending work without touching
' the database.
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Models.TaskManagement

Namespace TaskManagement
    Partial Public Class TaskTemplateActionsRepository
        Implements IGenericRepository(Of TaskTemplateAction)

        ''' <summary>
        ''' Each read or save invokes the factory for a fresh context and disposes it when done, so
        ''' no context outlives a single call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(item As TaskTemplateAction) Implements IGenericRepository(Of TaskTemplateAction).Add
            ' A null item is ignored, and an item already pending as new is not added again.
            If item IsNot Nothing AndAlso Not _newActions.Contains(item) Then
                _newActions.Add(item)
            End If
        End Sub

        Public Sub Delete(item As TaskTemplateAction) Implements IGenericRepository(Of TaskTemplateAction).Delete
            ' A pending new item never reached the database, so deleting it only drops it from the
            ' new set. Any other item has its ID queued for removal. Removing it from the changed
            ' set stops an update being issued for a row that is about to go. A second delete of
            ' the same stored item is ignored because its ID is already queued.
            If item IsNot Nothing AndAlso Not _deletedActions.Contains(item.ActionUID) Then
                If _newActions.Contains(item) Then
                    _newActions.Remove(item)
                Else
                    _deletedActions.Add(item.ActionUID)
                End If
                _changedActions.Remove(item)
            End If
        End Sub

        Public Sub MarkAsChanged(item As TaskTemplateAction) Implements IGenericRepository(Of TaskTemplateAction).MarkAsChanged
            ' New items are left out because their current values are written in full when they
            ' are inserted.
            If item IsNot Nothing AndAlso
                Not _changedActions.Contains(item) AndAlso
                Not _newActions.Contains(item) Then
                _changedActions.Add(item)
            End If
        End Sub

        Public Function GetItem(id As Guid) As TaskTemplateAction Implements IGenericRepository(Of TaskTemplateAction).GetItem
            ' Lookup order is changed items first, then new items, then the database, unless the
            ' ID is queued for deletion.
            Dim item = _changedActions.FirstOrDefault(Function(x) x.ActionUID = id)
            item = If(item, _newActions.FirstOrDefault(Function(x) x.ActionUID = id))
            If item Is Nothing AndAlso Not _deletedActions.Contains(id) Then
                Using dbContext = _contextFactory.Invoke()
                    item = GetActions(dbContext).FirstOrDefault(Function(x) x.ActionUID = id)
                End Using
            End If
            Return item
        End Function

        Public Function GetItems(query As IQuery(Of TaskTemplateAction)) As IEnumerable(Of TaskTemplateAction) Implements IGenericRepository(Of TaskTemplateAction).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke()
                ' With nothing pending, the whole query runs in the database.
                If _changedActions.Count = 0 AndAlso
                   _deletedActions.Count = 0 AndAlso
                   _newActions.Count = 0 Then
                    Return GetActions(context).Where(query.AsExpression()).ToList()
                Else
                    ' GetActionsWithCache returns a materialized list, so the result stays valid
                    ' after the context is disposed.
                    Return GetActionsWithCache(context, query)
                End If
            End Using
        End Function

        Private Function GetActionsWithCache(context As Entities, query As IQuery(Of TaskTemplateAction)) As IEnumerable(Of TaskTemplateAction)
            ' Stored rows whose IDs are changed or deleted are excluded, so a changed item appears
            ' only in its in-memory version. For example, with stored rows A and B, A changed, B
            ' deleted and C new, the database contributes neither row, and A and C are appended if
            ' they match the query.
            Dim changedAndDeletedActionIDs = _changedActions.Select(Function(x) x.ActionUID).Union(_deletedActions)
            Dim result = GetActions(context).
                         Where(Function(x) Not changedAndDeletedActionIDs.Contains(x.ActionUID)).
                         Where(query.AsExpression()).
                         ToList()

            ' The same query expression is evaluated in memory over the union of the changed and
            ' new sets.
            Dim query2 = _changedActions.AsQueryable().Union(_newActions).Where(query.AsExpression())
            result.AddRange(query2)
            Return result
        End Function

        Public Sub ClearChanges() Implements IGenericRepository(Of TaskTemplateAction).ClearChanges
            _changedActions.Clear()
            _deletedActions.Clear()
            _newActions.Clear()
        End Sub

        Public Sub SaveChanges() Implements IGenericRepository(Of TaskTemplateAction).SaveChanges
            If _changedActions.Count <> 0 OrElse
               _deletedActions.Count <> 0 OrElse
               _newActions.Count <> 0 Then
                Using context = _contextFactory.Invoke()
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    context.SaveChanges()
                    ' The pending sets are cleared only after the commit returns, so if the commit
                    ' throws, the pending work is kept.
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Queues updates, then deletes, then inserts on the given context. This overload neither
        ''' commits nor clears the pending sets; the caller does both.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedActions.Count > 0 Then
                SaveChangedActions(context)
            End If
            If _deletedActions.Count > 0 Then
                SaveDeletedActions(context)
            End If
            If _newActions.Count > 0 Then
                SaveNewActions(context)
            End If
        End Sub


        Private Sub SaveDeletedActions(context As Entities)
            Dim dbActions = context.TaskVorlagenActionsSet.
                            Where(Function(x) _deletedActions.Contains(x.ActionUID)).
                            ToList()
            context.TaskVorlagenActionsSet.RemoveRange(dbActions)
        End Sub

        Private Sub SaveChangedActions(context As Entities)
            ' Items that are also new or deleted are filtered out again, so each row gets at most
            ' one kind of operation.
            Dim actions = (From x In _changedActions.Except(_newActions)
                           Where Not _deletedActions.Contains(x.ActionUID)
                           Select x).ToList()
            ' The ID list is deferred and is translated into the database query.
            Dim actionIDs = actions.Select(Function(x) x.ActionUID)
            Dim dbActions = context.TaskVorlagenActionsSet.
                            Where(Function(x) actionIDs.Contains(x.ActionUID)).
                            ToList()
            For Each action In actions
                Dim dbAction = dbActions.FirstOrDefault(Function(x) x.ActionUID = action.ActionUID)
                ' A changed item without a stored row is skipped. The template link is not among
                ' the copied fields, so an update keeps the stored template.
                If dbAction IsNot Nothing Then
                    dbAction.BearbeiterUID = action.EditorUID
                    dbAction.ErinnerungDelta = action.ReminderDelta
                    dbAction.FälligkeitDelta = action.DeadlineDelta
                    dbAction.Status = action.State
                    dbAction.Step = action.Step
                    dbAction.Text = action.Text
                    dbAction.Titel = action.Title
                    dbAction.TypeUID = action.TypeUID
                End If
            Next
        End Sub

        Private Sub SaveNewActions(context As Entities)
            ' Each pending new action becomes a row, and only here is the template link written.
            Dim newDbActions = _newActions.Select(Function(x) New TaskVorlagenActions With {
                                                  .ActionUID = x.ActionUID,
                                                  .BearbeiterUID = x.EditorUID,
                                                  .ErinnerungDelta = x.ReminderDelta,
                                                  .FälligkeitDelta = x.DeadlineDelta,
                                                  .Status = x.State,
                                                  .Step = x.Step,
                                                  .TaskVorlageUID = x.TemplateUID,
                                                  .Text = x.Text,
                                                  .Titel = x.Title,
                                                  .TypeUID = x.TypeUID
                                             }).ToList()
            context.TaskVorlagenActionsSet.AddRange(newDbActions)
        End Sub

        ''' <summary>
        ''' The stored rows as TaskTemplateAction items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetActions(context As Entities) As IQueryable(Of TaskTemplateAction)
            ' The result stays an IQueryable, so callers' filters run in the database.
            Return context.TaskVorlagenActionsSet.Select(Function(x) New TaskTemplateAction With {
                .ActionUID = x.ActionUID,
                .EditorUID = x.BearbeiterUID,
                .ReminderDelta = x.ErinnerungDelta,
                .DeadlineDelta = x.FälligkeitDelta,
                .State = x.Status,
                .Step = x.Step,
                .TemplateUID = x.TaskVorlageUID,
                .Text = x.Text,
                .Title = x.Titel,
                .TypeUID = x.TypeUID})
        End Function

        ''' <summary>
        ''' The changed set holds stored items with edits, and the deleted set holds only their IDs.
        ''' The new set holds items not yet stored. All three persist across calls until SaveChanges
        ''' or ClearChanges.
        ''' </summary>
        Private _changedActions As New HashSet(Of TaskTemplateAction)
        Private _deletedActions As New HashSet(Of Guid)
        Private _newActions As New HashSet(Of TaskTemplateAction)
    End Class
End Namespace
