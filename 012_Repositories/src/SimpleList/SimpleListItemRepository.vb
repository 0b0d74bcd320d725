' Keeps an in-memory record of SimpleListItem additions, edits and deletions and writes them to
' the SimpleListItemsSet table through an Entities context made by the injected factory. Add,
' MarkAsChanged and Delete only fill the three pending sets; nothing reaches the database until a
' SaveChanges overload copies that work into a context, and only the parameterless SaveChanges
' also commits and then clears the sets. Reads merge the stored rows with the pending sets, so
' unsaved new and changed items are visible and pending deletions are hidden. Each public read,
' and the parameterless save, creates and disposes its own context.
Imports Lorvator.DataModels
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Repositories
Imports Models.SimpleList
Imports System.Linq.Expressions
Namespace SimpleList
'''<summary>
''' Repository für die Klasse SimpleListItem
''' </summary>
<RepositoryComponent>
Partial Public Class SimpleListItemRepository
    Implements ISimpleListItemRepository, IDataComponent

#Region "Constructor"

    'ctor
    ''' <summary>
    ''' Erstellt eine neue Instanz von <see cref="SimpleListItemRepository"/>.
    ''' </summary>
    Public Sub New(ContextFactory As Func(Of Entities))
        If ContextFactory Is Nothing Then Throw New ArgumentNullException("ContextFactory")
        _ContextFactory = ContextFactory
    End Sub
#End Region

#Region "Fields"

    ''' <summary>
    ''' Called once per public read and per parameterless save, so no context outlives a single
    ''' call.
    ''' </summary>
    Dim _ContextFactory As Func(Of Entities)
    ''' <summary>
    ''' Items that have never been stored; they are inserted as a whole, so they never also need to
    ''' be in _changedItems.
    ''' </summary>
    Private _newItems As New HashSet(Of SimpleListItem)
    Private _changedItems As New HashSet(Of SimpleListItem)
    ''' <summary>
    ''' Only the ItemUID is kept for deletions, because the row is removed by key and the object
    ''' itself is not needed again.
    ''' </summary>
    Private _deletedItems As New HashSet(Of Guid)

#End Region

#Region "Methods"

#Region "Public"
    Public Sub Add(item As SimpleListItem) Implements ISimpleListItemRepository.Add
        If item Is Nothing Then Exit Sub
        If _newItems.Contains(item) = False Then _newItems.Add(item)
    End Sub

    Public Sub Delete(item As SimpleListItem) Implements ISimpleListItemRepository.Delete
        If item Is Nothing Then Exit Sub
        ' An item still in _newItems was never written, so dropping it from the pending inserts is
        ' enough and no delete reaches the database.
        If _newItems.Contains(item) Then
            _newItems.Remove(item)
        Else
            _deletedItems.Add(item.ItemUID)
        End If
        ' Removing the item from _changedItems keeps SaveChangedItems from updating a row that the
        ' same save is meant to remove.
        _changedItems.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As SimpleListItem) Implements ISimpleListItemRepository.MarkAsChanged
        If item Is Nothing Then Exit Sub
        ' A new item's insert already carries its current values, so it is not tracked a second
        ' time as changed.
        If _newItems.Contains(item) Then Exit Sub
        If _changedItems.Contains(item) Then Exit Sub
        _changedItems.Add(item)
    End Sub

    Public Sub ClearChanges() Implements ISimpleListItemRepository.ClearChanges, IRepository.ClearChanges
        _newItems.Clear()
        _changedItems.Clear()
        _deletedItems.Clear()
    End Sub

    Public Sub SaveChanges() Implements ISimpleListItemRepository.SaveChanges, IRepository.SaveChanges
        ' The ClearChanges call sits after context.SaveChanges, so if the commit throws, the
        ' pending sets survive and a later call can retry them.
        Using context = _ContextFactory()
            context.Database.Connection.Open()
            SaveChanges(context)         'Speichern der Änderungen in der DB
            context.SaveChanges()
            ClearChanges()              'Bereinigen der Sammlungen
        End Using
    End Sub

    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
        ' This overload neither commits nor clears the pending sets; the owner of the supplied
        ' context has to call SaveChanges on it and then ClearChanges.
        SaveChanges(context.EntitiesContext)
    End Sub

    Public Sub SaveChanges(context As Entities)
        ' Updates, deletes and inserts are only staged on the context here; the database sees them
        ' when the context's own SaveChanges runs.
        If _changedItems.Count > 0 Then SaveChangedItems(context)         'Speichern der geänderten Einträge
        If _deletedItems.Count > 0 Then SaveDeletedItems(context)         'Speichern der gelöschten Einträge
        If _newItems.Count > 0 Then SaveNewItems(context)                 'Speichern der neuen Einträge
    End Sub

    Private Sub SaveNewItems(context As Entities)
        ' A null CompletedFromUID or LinkUID is written as New Guid. CreatedAt and CreatorUID are
        ' copied only here, because SaveChangedItems never rewrites them.
        Dim newEntities = From x In _newItems
                          Select New SimpleListItems() With {
                        .Anzahl = x.Count,
                        .Bezeichnung = x.Name,
                        .EintragUID = x.ItemUID,
                        .ErledigtAm = x.CompletedAt,
                        .ErledigtVonUID = If(x.CompletedFromUID, New Guid),
                        .ErstelltAm = x.CreatedAt,
                        .ErstelltVonUID = x.CreatorUID,
                        .GruppeUID = x.GroupUID,
                        .KategorieUID = x.CategoryUID,
                        .Kommentar = x.Comment,
                        .LinkTyp = x.LinkTyp,
                        .LinkUID = If(x.LinkUID, New Guid),
                        .Notiz = x.Note,
                        .Preis = x.Price,
                        .Privat = x.Privat,
                        .SimpleListUID = x.SimpleListUID,
                        .Sort = x.Sort,
                        .TypUID = x.TypUID,
                        .Status = x.State,
                        .Sichtbarkeit = x.Visibility
                    }
        ' The deferred query is enumerated here, once per pending new item.
        context.SimpleListItemsSet.AddRange(newEntities)
    End Sub

    ''' <summary>
    ''' The stored rows as SimpleListItem items; the query runs when the caller enumerates it.
    ''' </summary>
    Private Function GetItems(context As Entities) As IQueryable(Of SimpleListItem)
        ' Because the projection stays an IQueryable, filters added by callers are applied in the
        ' database query rather than in memory.
        Return context.SimpleListItemsSet.Select(Function(x) New SimpleListItem With {
            .Count = x.Anzahl,
            .Name = x.Bezeichnung,
            .ItemUID = x.EintragUID,
            .CompletedAt = x.ErledigtAm,
            .CompletedFromUID = x.ErledigtVonUID,
            .CreatedAt = x.ErstelltAm,
            .CreatorUID = x.ErstelltVonUID,
            .GroupUID = x.GruppeUID,
            .CategoryUID = x.KategorieUID,
            .Comment = x.Kommentar,
            .LinkTyp = x.LinkTyp,
            .LinkUID = x.LinkUID,
            .Note = x.Notiz,
            .Price = x.Preis,
            .Privat = x.Privat,
            .SimpleListUID = x.SimpleListUID,
            .Sort = x.Sort,
            .TypUID = x.TypUID,
            .State = x.Status,
            .Visibility = x.Sichtbarkeit})
    End Function

    Private Sub SaveChangedItems(context As Entities)
        Dim ids = From x In _changedItems Select x.ItemUID

        ' All changed rows are fetched in one query keyed by EintragUID; ToDictionary throws if
        ' two rows share an EintragUID.
        Dim loadedDictionary = (From s In context.SimpleListItemsSet
                                Where ids.Contains(s.EintragUID)
                                Select s).ToDictionary(Function(s) s.EintragUID)


        Dim entityToUpdate As SimpleListItems = Nothing

        For Each changedItem In _changedItems

            ' A changed item with no stored row, for example one removed elsewhere, is skipped
            ' without an error. The loaded entities are tracked by the context, so setting their
            ' properties is what produces the updates.
            If loadedDictionary.TryGetValue(changedItem.ItemUID, entityToUpdate) Then
                'Update Values
                With entityToUpdate
                    .Anzahl = changedItem.Count
                    .Bezeichnung = changedItem.Name
                    .ErledigtAm = changedItem.CompletedAt
                    .ErledigtVonUID = If(changedItem.CompletedFromUID, New Guid)
                    .GruppeUID = changedItem.GroupUID
                    .KategorieUID = changedItem.CategoryUID
                    .Kommentar = changedItem.Comment
                    .LinkTyp = changedItem.LinkTyp
                    .LinkUID = If(changedItem.LinkUID, New Guid)
                    .Notiz = changedItem.Note
                    .Preis = changedItem.Price
                    .Privat = changedItem.Privat
                    .Sichtbarkeit = changedItem.Visibility
                    .SimpleListUID = changedItem.SimpleListUID
                    .Sort = changedItem.Sort
                    .Status = changedItem.State
                    .TypUID = changedItem.TypUID
                End With
            End If
        Next
    End Sub

    Private Sub SaveDeletedItems(context As Entities)
        'Speichern der gelöschten Objekte
        Dim removeEntitites = From s In context.SimpleListItemsSet
                              Where _deletedItems.Contains(s.EintragUID)
        ' RemoveRange only marks the matching rows; pending IDs with no stored row are ignored.
        context.SimpleListItemsSet.RemoveRange(removeEntitites)
    End Sub

    Public Function GetItems(query As IQuery(Of SimpleListItem)) As IEnumerable(Of SimpleListItem) Implements ISimpleListItemRepository.GetItems
        If query Is Nothing Then Throw New ArgumentNullException("query")

        Using context = _ContextFactory()

            ' With nothing pending, the predicate runs entirely in the database; otherwise the
            ' result has to be merged with the pending sets.
            If _changedItems.Count = 0 AndAlso
                _newItems.Count = 0 AndAlso
                _deletedItems.Count = 0 Then

                ' ToList runs inside the Using block, because a deferred query could not be
                ' enumerated once the context is disposed.
                Return GetItems(context).Where(query.AsExpression()).ToList()
            Else
                Return GetItemsWithCache(context, query).ToList()
            End If
        End Using
    End Function

    Private Function GetItemsWithCache(context As Entities, query As IQuery(Of SimpleListItem)) As IEnumerable(Of SimpleListItem)
        Return GetItemsWithCache(context, query.AsExpression)
    End Function

    Private Function GetItemsWithCache(context As Entities, query As Expressions.Expression(Of Func(Of SimpleListItem, Boolean))) As IEnumerable(Of SimpleListItem)
        ' Changed items are excluded from the database part as well, so their unsaved in-memory
        ' values replace the stored ones. Example: stored A, B and C, with A changed, C deleted
        ' and D new, gives B from the database, then A and D from memory if they match.
        Dim deletedIds = (From x In _changedItems Select x.ItemUID).Union(_deletedItems)

        'Keine gelöschten oder geänderten hinzufügen
        Dim res = GetItems(context).
            Where(Function(x) Not deletedIds.Contains(x.ItemUID)).
            Where(query).ToList()

        'Kann/darf nicht geändert werden um unterschiede zwischen DB und Objekten zu vermeiden
        res.AddRange(_changedItems.Union(_newItems).Where(query.Compile()))

        ' Database rows come first and pending items follow, with no sorting applied afterwards.
        Return res
    End Function

    Public Function GetItems(linkTyp As HumanResourcesEnums.SimpleListItemLinkTypen, linkId As Guid) As IList(Of SimpleListItem) Implements ISimpleListItemRepository.GetItems

        Using context = _ContextFactory().SetAsReadOnly()
            context.Database.Connection.Open()

            Dim listLinkTyp = GetListLinkTyp(linkTyp)

            ' An item matches when it links directly to linkId with linkTyp, or when its list
            ' links to linkId with the mapped list type. The second branch applies only when
            ' GetListLinkTyp returns a value.
            Dim query As Expression(Of Func(Of SimpleListItem, Boolean)) =
                Function(item) (item.LinkTyp = linkTyp AndAlso item.LinkUID IsNot Nothing AndAlso item.LinkUID.Value = linkId) OrElse
                    (listLinkTyp IsNot Nothing AndAlso item.SimpleListUID IsNot Nothing AndAlso item.SimpleListLinkTyp IsNot Nothing AndAlso item.SimpleListLinkUID IsNot Nothing AndAlso item.SimpleListLinkTyp.Value = listLinkTyp.Value AndAlso item.SimpleListLinkUID.Value = linkId)

            ' This path always goes through the merge, even with nothing pending; in that case the
            ' exclusion set is empty and only stored rows come back.
            Return GetItemsWithCache(context, query).ToList()
        End Using
    End Function

    Private Function GetListLinkTyp(linkTyp As HumanResourcesEnums.SimpleListItemLinkTypen) As HumanResourcesEnums.SimpleListLinkTypen?
        ' Only Projekte and Projektfragment have a list-level equivalent; every other link type
        ' returns Nothing, which turns the list branch of the query off.
        Select Case linkTyp
            Case HumanResourcesEnums.SimpleListItemLinkTypen.Projekte : Return HumanResourcesEnums.SimpleListLinkTypen.Projekte
            Case HumanResourcesEnums.SimpleListItemLinkTypen.Projektfragment : Return HumanResourcesEnums.SimpleListLinkTypen.Projektfragment
            Case Else : Return Nothing
        End Select
    End Function
#End Region
#End Region

End Class
End Namespace
