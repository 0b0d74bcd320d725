' Keeps pending additions, edits and deletions of task template visibility records in memory and
' writes them to the database in one batch. Reads merge these pending lists with rows built by
' joining the visibility table with the factory and department tables, so callers see their
' unsaved edits before saving. Add, MarkAsChanged and Delete only touch the lists. SaveChanges
' takes a context from the factory, applies changed, deleted and new entries in that order,
' commits, and then clears the lists.
Imports System.Data.Entity
Imports Models.Common
Imports Models.Repositories
Imports Lorvator

Namespace TaskManagement
    ''' <summary>
    ''' Repository for task template visibilities
    ''' </summary>
    Public Class TaskTemplateVisibilitiesRepository
        Implements IGenericRepository(Of Visibility), IGenericReadOnlyRepository(Of Visibility, Guid)

        ''' <summary>
        ''' Invoked for every read and every save, and each returned context is disposed by a Using
        ''' block.
        ''' </summary>
        Private _contextFactory As Func(Of DataModels.HumanResources.Entities)
        Private _changedVisibilities As New List(Of Visibility)
        ''' <summary>
        ''' Deletions are tracked by VisibilityUID only, so a deleted item needs no live object.
        ''' </summary>
        Private _deletedVisibilities As New List(Of Guid)
        Private _newVisibilities As New List(Of Visibility)

        ''' <summary>
        ''' Creates a task template visibilities repository
        ''' </summary>
        Public Sub New(contextFactory As Func(Of DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(item As Visibility) Implements IGenericRepository(Of Visibility).Add
            ' Null items are ignored, and List.Contains stops the same item (by Equals) from being
            ' queued twice.
            If item IsNot Nothing AndAlso Not _newVisibilities.Contains(item) Then _newVisibilities.Add(item)
        End Sub

        Public Sub Delete(item As Visibility) Implements IGenericRepository(Of Visibility).Delete
            If item IsNot Nothing AndAlso Not _deletedVisibilities.Contains(item.VisibilityUID) Then
                ' An item that was only added locally is simply dropped from the new list, so no
                ' delete is issued for a row that was never inserted.
                If _newVisibilities.Contains(item) Then
                    _newVisibilities.Remove(item)
                Else
                    _deletedVisibilities.Add(item.VisibilityUID)
                End If
                ' A deleted item must not also be updated at save time.
                _changedVisibilities.Remove(item)
            End If
        End Sub

        Public Sub MarkAsChanged(item As Visibility) Implements IGenericRepository(Of Visibility).MarkAsChanged
            ' New items are skipped because their full state is inserted on save anyway.
            If item IsNot Nothing AndAlso Not _changedVisibilities.Contains(item) AndAlso Not _newVisibilities.Contains(item) Then _changedVisibilities.Add(item)
        End Sub

        Public Function GetItem(id As Guid) As Visibility Implements IGenericReadOnlyRepository(Of Visibility, Guid).GetItem, IGenericRepository(Of Visibility).GetItem
            ' Lookup order is changed items, then new items, then the database. An ID pending
            ' deletion returns Nothing without querying.
            Dim result = _changedVisibilities.FirstOrDefault(Function(x) x.VisibilityUID = id)
            If result Is Nothing Then result = _newVisibilities.FirstOrDefault(Function(x) x.VisibilityUID = id)
            If result Is Nothing AndAlso Not _deletedVisibilities.Contains(id) Then
                Using context = _contextFactory()
                    result = GetVisibilities(context).FirstOrDefault(Function(x) x.VisibilityUID = id)
                End Using
            End If
            Return result
        End Function

        Public Function GetItems(query As IQuery(Of Visibility)) As IEnumerable(Of Visibility) Implements IGenericReadOnlyRepository(Of Visibility, Guid).GetItems, IGenericRepository(Of Visibility).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke()
                ' With no pending work the filter runs in the database. ToList materializes the
                ' rows before the context is disposed.
                If _changedVisibilities.Count = 0 AndAlso _deletedVisibilities.Count = 0 AndAlso _newVisibilities.Count = 0 Then
                    Return GetVisibilities(context).Where(query.AsExpression).ToList
                Else
                    Return GetVisibilitiesWithCache(context, query)
                End If
            End Using
        End Function

        Private Function GetVisibilitiesWithCache(context As DataModels.HumanResources.Entities, query As IQuery(Of Visibility)) As IEnumerable(Of Visibility)
            'First get the changed items without new
            Dim changedItemIDs = _changedVisibilities.Select(Function(x) x.VisibilityUID).Union(_deletedVisibilities)
            ' Database rows whose ID is changed or deleted are excluded so the in-memory copy
            ' replaces them. Example: database rows A, B, C with B changed and C deleted yield A
            ' from the database, then B from the cache.
            Dim result = GetVisibilities(context).Where(Function(x) Not changedItemIDs.Contains(x.VisibilityUID)).Where(query.AsExpression).ToList
            'Then add the changed and new items
            result.AddRange(_changedVisibilities.Union(_newVisibilities).AsQueryable.Where(query.AsExpression))
            ' Database matches come first, followed by cached matches, which are filtered in
            ' memory through AsQueryable.
            Return result
        End Function

        Private Function GetVisibilities(context As DataModels.HumanResources.Entities) As IQueryable(Of Visibility)
            ' Inner joins mean a visibility row appears only when both its factory and its
            ' department exist. The projection into Visibility runs inside the query.
            Return (From x In context.TaskVorlagenSichtbarkeitenSet Join y In context.FST_BetriebeSet On x.BetriebUID Equals y.BetriebUID).
                Join(context.FST_AbteilungenSet, Function(x) x.x.AbteilungUID, Function(z) z.AbteilungUID, Function(a, b) New Visibility() With {
                    .DepartmentColor = b.Farbe,
                    .DepartmentName = b.Bezeichnung,
                    .DepartmentUID = b.AbteilungUID,
                    .FactoryColor = a.y.Farbe,
                    .FactoryName = a.y.Bezeichnung,
                    .FactoryUID = a.y.BetriebUID,
                    .ObjectUID = a.x.VorlageUID,
                    .VisibilityUID = a.x.SichtbarkeitUID})
        End Function

        ''' <summary>
        ''' Discards pending work without touching the database. It is also called after a
        ''' successful save.
        ''' </summary>
        Public Sub ClearChanges() Implements IGenericRepository(Of Visibility).ClearChanges
            _changedVisibilities.Clear()
            _deletedVisibilities.Clear()
            _newVisibilities.Clear()
        End Sub

        Public Sub SaveChanges() Implements IGenericRepository(Of Visibility).SaveChanges
            If _changedVisibilities.Count <> 0 OrElse _deletedVisibilities.Count <> 0 OrElse _newVisibilities.Count <> 0 Then
                Using context = _contextFactory.Invoke
                    ' The lists are cleared only after context.SaveChanges returns, so pending
                    ' work survives if the commit throws.
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    context.SaveChanges()
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Saves the changes without context saving
        ''' </summary>
        Public Sub SaveChanges(context As DataModels.HumanResources.Entities)
            ' Lets a caller stage these changes in a shared context and commit it themselves. The
            ' lists are not cleared here.
            If _changedVisibilities.Count > 0 Then SaveChangedVisibilities(context)
            If _deletedVisibilities.Count > 0 Then SaveDeletedVisibilities(context)
            If _newVisibilities.Count > 0 Then SaveNewVisibilities(context)
        End Sub

        Private Sub SaveNewVisibilities(context As DataModels.HumanResources.Entities)
            Dim result = _newVisibilities.Select(Function(x) New DataModels.HumanResources.TaskVorlagenSichtbarkeiten() With {
                    .AbteilungUID = x.DepartmentUID,
                    .BetriebUID = x.FactoryUID,
                    .SichtbarkeitUID = x.VisibilityUID,
                    .VorlageUID = x.ObjectUID}).ToList
            context.TaskVorlagenSichtbarkeitenSet.AddRange(result)
        End Sub

        Private Sub SaveDeletedVisibilities(context As DataModels.HumanResources.Entities)
            ' IDs with no matching row are skipped.
            Dim result = context.TaskVorlagenSichtbarkeitenSet.Where(Function(x) _deletedVisibilities.Contains(x.SichtbarkeitUID)).ToList
            context.TaskVorlagenSichtbarkeitenSet.RemoveRange(result)
        End Sub

        Private Sub SaveChangedVisibilities(context As DataModels.HumanResources.Entities)
            ' New items are excluded because they are inserted instead, and deleted ones because
            ' they are removed.
            Dim result = _changedVisibilities.Except(_newVisibilities).Where(Function(x) Not _deletedVisibilities.Contains(x.VisibilityUID)).ToList
            Dim changeKeys = result.Select(Function(x) x.VisibilityUID)
            Dim taskTemplateVisibilities = context.TaskVorlagenSichtbarkeitenSet.Where(Function(x) changeKeys.Contains(x.SichtbarkeitUID)).ToList
            For Each visibility In result
                ' Only the department and factory keys are copied back, so changes to ObjectUID
                ' are not written.
                With taskTemplateVisibilities.FirstOrDefault(Function(x) x.SichtbarkeitUID = visibility.VisibilityUID)
                    .AbteilungUID = visibility.DepartmentUID
                    .BetriebUID = visibility.FactoryUID
                End With
            Next
        End Sub
    End Class
End Namespace
