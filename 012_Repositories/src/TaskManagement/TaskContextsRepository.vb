' Keeps pending additions, edits and deletions of task contexts in memory and applies them to an
' Entities instance that the caller passes in, while reads open a fresh Entities from the factory
' for each call and map stored rows to TaskContext objects. Add, MarkAsChanged and Delete only
' record intent in three sets. SaveChanges writes those sets into the given Entities: it updates
' changed rows, flags deleted rows through Storno, and adds new rows. It does not commit the
' Entities or empty the sets; ClearChanges does the emptying.
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Models.TaskManagement

Namespace TaskManagement
Public Class TaskContextsRepository
    Implements ITaskContextsRepository

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' New and changed contexts are matched by the TaskContext's own equality, while deletions are
    ''' keyed by ContextUID.
    ''' </summary>
    Private _changedContexts As New HashSet(Of TaskContext)
    Private _deletedContexts As New HashSet(Of Guid)
    Private _newContexts As New HashSet(Of TaskContext)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(context As TaskContext) Implements ITaskContextsRepository.Add
        If context Is Nothing Then Return

        _newContexts.Add(context)
    End Sub

    Public Sub Delete(context As TaskContext) Implements ITaskContextsRepository.Delete
        If context Is Nothing OrElse _deletedContexts.Contains(context.ContextUID) Then Return

        ' A context that was never saved has no row to flag, so deleting it simply cancels the
        ' pending insert.
        If _newContexts.Contains(context) Then
            ' New contexts can't be deleted. Just remove the contexts from the collection
            ' of new contexts.
            _newContexts.Remove(context)
        Else
            ' Existing contexts are marked as deleted.
            _deletedContexts.Add(context.ContextUID)
        End If

        ' Deleted contexts are no longer marked as changed (if their changes have not
        ' been saved yet).
        _changedContexts.Remove(context)
    End Sub

    Public Sub MarkAsChanged(context As TaskContext) Implements ITaskContextsRepository.MarkAsChanged
        ' A new context is inserted from its current values at save time, so tracking it as
        ' changed as well would add nothing.
        If context Is Nothing OrElse _newContexts.Contains(context) Then Return
        _changedContexts.Add(context)
    End Sub


    Public Function GetItem(id As Guid) As TaskContext Implements ITaskContextsRepository.GetItem
        Using context = _contextFactory()
            ' FirstOrDefault runs the query before the Entities is disposed and gives Nothing when
            ' no row has this id.
            Return GetContexts(context).FirstOrDefault(Function(x) x.ContextUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of TaskContext)) As IList(Of TaskContext) Implements ITaskContextsRepository.GetItems
        If query Is Nothing Then
            Throw New ArgumentNullException(NameOf(query))
        End If

        Using context = _contextFactory()
            ' ToList materializes the results while the Entities is still open; returning the bare
            ' query would fail once it is disposed.
            Return GetContexts(context).Where(query.AsExpression).ToList
        End Using
    End Function

    Public Function GetCurrentContexts(Optional getDeleted As Boolean = False) As IList(Of TaskContext) Implements ITaskContextsRepository.GetCurrentContexts
        Using context = _contextFactory()
            ' When getDeleted is True every row is returned; otherwise rows whose Storno flag is
            ' set are filtered out.
            Return GetContexts(context).
                Where(Function(x As TaskContext) If(Not getDeleted, Not x.IsDeleted, True)).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Maps a stored row to a TaskContext. A null ParentKontextUID becomes Guid.Empty, and the save
    ''' methods turn Guid.Empty back into null.
    ''' </summary>
    Private Function GetContexts(context As Entities) As IQueryable(Of TaskContext)
        Return From x In context.TaskKontexteSet
               Let symbol = x.Symbole.SymbolKlein
               Select New TaskContext With {
                    .Color = x.Farbe,
                    .ContextUID = x.KontextUID,
                    .Icon = x.Symbole.SymbolKlein,
                    .IsDeleted = x.Storno,
                    .Name = x.Bezeichnung,
                    .Note = x.Notiz,
                    .ParentUID = If(x.ParentKontextUID, Guid.Empty),
                    .Shortname = x.Kürzel,
                    .SortId = x.SortId,
                    .SymbolUID = x.SymbolUID
                }
    End Function

    Public Sub ClearChanges()
        _changedContexts.Clear()
        _deletedContexts.Clear()
        _newContexts.Clear()
    End Sub

    Friend Sub SaveChanges(context As Entities)
        If _changedContexts.Count > 0 Then SaveChangedContexts(context)
        If _deletedContexts.Count > 0 Then SaveDeletedContexts(context)
        If _newContexts.Count > 0 Then SaveNewContexts(context)
    End Sub

    Private Sub SaveChangedContexts(context As Entities)
        Dim contextIDs = _changedContexts.Select(Function(x) x.ContextUID)
        ' Loads all changed rows in one query. A tracked context with no matching row, for example
        ' one removed elsewhere, is skipped without error.
        Dim existingContexts As Dictionary(Of Guid, TaskKontexte) =
            (From x In context.TaskKontexteSet Where contextIDs.Contains(x.KontextUID)).ToDictionary(Function(x) x.KontextUID, Function(x) x)

        Dim model As TaskKontexte = Nothing
        For Each task As TaskContext In _changedContexts
            If existingContexts.TryGetValue(task.ContextUID, model) Then
                model.Bezeichnung = task.Name
                model.Farbe = task.Color
                model.Kürzel = task.Shortname
                model.Notiz = task.Note
                ' ContextUID and IsDeleted are not copied back, so MarkAsChanged cannot restore a
                ' deleted context or change its key.
                model.ParentKontextUID = If(task.ParentUID <> Guid.Empty, task.ParentUID, CType(Nothing, Guid?))
                model.SortId = task.SortId
                model.SymbolUID = task.SymbolUID
            End If
        Next
    End Sub

    Private Sub SaveDeletedContexts(context As Entities)
        ' Deletion is soft: the rows stay in the table with Storno set to True. UIDs that match no
        ' row are ignored.
        Dim deletedContexts = (From x In context.TaskKontexteSet
            Where _deletedContexts.Contains(x.KontextUID)).ToList
        For Each contextModel In deletedContexts
            contextModel.Storno = True
        Next
    End Sub

    Private Sub SaveNewContexts(context As Entities)
        ' Select is lazy, so the TaskContext values are read only when AddRange enumerates the
        ' sequence. Storno is left at its default.
        Dim newContexts = _newContexts.Select(Function(x) New TaskKontexte With
                                                      {
                                                          .Bezeichnung = x.Name,
                                                          .Farbe = x.Color,
                                                          .KontextUID = x.ContextUID,
                                                          .Kürzel = x.Shortname,
                                                          .Notiz = x.Note,
                                                          .ParentKontextUID = If(x.ParentUID <> Guid.Empty, x.ParentUID, CType(Nothing, Guid?)),
                                                          .SortId = x.SortId,
                                                          .SymbolUID = x.SymbolUID
                                                      })
        context.TaskKontexteSet.AddRange(newContexts)
    End Sub
End Class
End Namespace
