' Keeps pending additions, edits and deletions of DeliveryInfo models in three in-memory sets and
' writes them to the store in one batch. Reads merge these sets with the stored rows, so callers
' see their own unsaved work. GetDeliveries maps stored rows to models, and SaveChangedDeliveries
' and SaveNewDeliveries map models back to rows with the same field list. SaveChanges opens its
' own context, applies edits, then deletions, then inserts, commits, and only then clears the
' sets. New and changed items are matched by DeliveryInfo equality, while deletions are kept by
' id.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Models.Repositories

Namespace CustomerManagement
    Partial Public Class DeliveriesRepository
        Implements IGenericRepository(Of DeliveryInfo)

        ''' <summary>
        ''' The factory is invoked once per read or save and each context is disposed at the end of
        ''' its Using block, so no context outlives a call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Edited items that already exist in the store; MarkAsChanged never adds an item that is
        ''' pending insertion, because the insert already writes its current state.
        ''' </summary>
        Private _changedDeliveries As New HashSet(Of DeliveryInfo)
        ''' <summary>
        ''' Held as ids, so GetItem can answer Nothing for a deleted id without querying the
        ''' database.
        ''' </summary>
        Private _deletedDeliveries As New HashSet(Of Guid)
        ''' <summary>
        ''' Items to insert on the next save; Add skips an item already present by HashSet equality.
        ''' </summary>
        Private _newDeliveries As New HashSet(Of DeliveryInfo)


        Public Sub Add(item As DeliveryInfo) Implements IGenericRepository(Of DeliveryInfo).Add
            If item Is Nothing OrElse _newDeliveries.Contains(item) Then Return
            _newDeliveries.Add(item)
        End Sub

        ''' <summary>
        ''' Deleting an item that was only pending insertion just drops it, so the save neither
        ''' inserts nor deletes it.
        ''' </summary>
        Public Sub Delete(item As DeliveryInfo) Implements IGenericRepository(Of DeliveryInfo).Delete
            If item Is Nothing OrElse _deletedDeliveries.Contains(item.DeliveryUID) Then Return
            If _newDeliveries.Contains(item) Then
                _newDeliveries.Remove(item)
            Else
                _deletedDeliveries.Add(item.DeliveryUID)
            End If
            ' Removing it from the edit set keeps SaveChangedDeliveries from updating a row that
            ' is about to be deleted.
            _changedDeliveries.Remove(item)
        End Sub

        Public Sub MarkAsChanged(item As DeliveryInfo) Implements IGenericRepository(Of DeliveryInfo).MarkAsChanged
            If item Is Nothing OrElse _changedDeliveries.Contains(item) OrElse _newDeliveries.Contains(item) Then Return
            _changedDeliveries.Add(item)
        End Sub

        ''' <summary>
        ''' Pending edits are searched first, then pending inserts, then the deleted ids, and only
        ''' then the database, so an unsaved copy wins over the stored row.
        ''' </summary>
        Public Function GetItem(id As Guid) As DeliveryInfo Implements IGenericRepository(Of DeliveryInfo).GetItem
            Dim item =
                If(_changedDeliveries.FirstOrDefault(Function(x) x.DeliveryUID = id),
                   _newDeliveries.FirstOrDefault(Function(x) x.DeliveryUID = id))
            If item IsNot Nothing Then Return item
            If _deletedDeliveries.Contains(id) Then Return Nothing
            Using context = _contextFactory.Invoke
                Return GetDeliveries(context).FirstOrDefault(Function(x) x.DeliveryUID = id)
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of DeliveryInfo)) As IEnumerable(Of DeliveryInfo) Implements IGenericRepository(Of DeliveryInfo).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke
                ' With nothing pending, the query runs straight against the database and the cache
                ' merge is skipped.
                If _changedDeliveries.Count = 0 AndAlso
                    _deletedDeliveries.Count = 0 AndAlso
                    _newDeliveries.Count = 0 Then
                    Return GetDeliveries(context).Where(query.AsExpression()).ToList
                End If
                Return GetItemsWithCache(context, query)
            End Using
        End Function

        ''' <summary>
        ''' Example: stored rows A, B and C match the query, B is edited, C is deleted and D is new
        ''' and matches. The database returns A, B and C, and the excluded ids are B and C, which
        ''' leaves A. The in-memory filter then keeps D, giving A and D. The edited B comes back
        ''' only if its new values still match the query.
        ''' </summary>
        Private Function GetItemsWithCache(context As Entities,
                                           query As IQuery(Of DeliveryInfo)) As IEnumerable(Of DeliveryInfo)

            Dim excludedIds = _changedDeliveries _
                       .Select(Function(x) x.DeliveryUID) _
                       .Union(_deletedDeliveries).ToList
            Dim items = GetDeliveries(context).Where(query.AsExpression()).ToList
            ' The same query expression is applied to the pending items by LINQ to Objects rather
            ' than translated to SQL. AddRange enumerates it before the context is disposed.
            Dim cachedItems = _changedDeliveries.Union(_newDeliveries).AsQueryable.Where(query.AsExpression())
            items.RemoveAll(Function(x) excludedIds.Contains(x.DeliveryUID))
            items.AddRange(cachedItems)
            Return items
        End Function

        ''' <summary>
        ''' The stored rows as models, the reverse of the save mapping; the query runs when the caller
        ''' enumerates it.
        ''' </summary>
        Private Shared Function GetDeliveries(context As Entities) As IQueryable(Of DeliveryInfo)
            Return context.VersandinfosSet.Select(Function(x) New DeliveryInfo With {
                .DepartmentUID = x.AbteilungUID, .AddressUID = x.AdresseUID, .EditorUID = x.BearbeiterUID,
                .OrderDate = x.Bestelldatum, .BusinessUID = x.BetriebUID, .Receiver = x.Empfänger, .Content = x.Inhalt,
                .CustomerUID = x.KundeUID, .Tax = x.MwSt, .Note = x.Notiz, .City = x.Ort, .PostCode = x.PLZ,
                .PriceBrutto = x.PreisBrutto, .PriceNetto = x.PreisNetto, .Street = x.Strasse, .Title = x.Titel,
                .TrackingId = x.TrackingId, .TypeUID = x.TypUID, .DeliveryUID = x.VersandinfoUID,
                .SentDate = x.Versendedatum, .ProcessUID = x.VorgangUID, .AdditionalInfo = x.Zusatz})
        End Function

        ''' <summary>
        ''' Discards pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements IGenericRepository(Of DeliveryInfo).ClearChanges
            _changedDeliveries.Clear()
            _deletedDeliveries.Clear()
            _newDeliveries.Clear()
        End Sub

        Public Sub SaveChanges() Implements IGenericRepository(Of DeliveryInfo).SaveChanges
            ' Returning early avoids creating a context when there is nothing to write.
            If _changedDeliveries.Count = 0 AndAlso
               _deletedDeliveries.Count = 0 AndAlso
               _newDeliveries.Count = 0 Then Return
            Using context = _contextFactory.Invoke
                ' Opening the connection explicitly keeps one connection open for the lookups in
                ' SaveChanges(context) and for the commit.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Pending sets are cleared only after the commit succeeds, so if
                ' context.SaveChanges throws they stay queued for another attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work on a caller's context but neither commits it nor clears the
        ''' sets; the caller must call context.SaveChanges and then ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedDeliveries.Count > 0 Then
                SaveChangedDeliveries(context)
            End If
            If _deletedDeliveries.Count > 0 Then
                SaveDeletedDeliveries(context)
            End If
            If _newDeliveries.Count > 0 Then
                SaveNewDeliveries(context)
            End If
        End Sub

        Private Sub SaveChangedDeliveries(context As Entities)
            ' The id projection is deferred over the HashSet and becomes a single IN query when
            ' ToDictionary runs.
            Dim ids = _changedDeliveries.Select(Function(x) x.DeliveryUID)
            Dim deliveries =
                context.VersandinfosSet _
                    .Where(Function(x) ids.Contains(x.VersandinfoUID)) _
                    .ToDictionary(Function(x) x.VersandinfoUID, Function(x) x)
            Dim delivery As Versandinfos = Nothing
            For Each item In _changedDeliveries
                ' An edited item with no stored row is skipped silently; the change tracker turns
                ' the assignments below into updates at commit time.
                If Not deliveries.TryGetValue(item.DeliveryUID, delivery) Then Continue For
                With delivery
                    .AbteilungUID = item.DepartmentUID
                    .AdresseUID = item.AddressUID
                    .BearbeiterUID = item.EditorUID
                    .Bestelldatum = item.OrderDate
                    .BetriebUID = item.BusinessUID
                    .Empfänger = item.Receiver
                    .Inhalt = item.Content
                    .KundeUID = item.CustomerUID
                    .MwSt = item.Tax
                    .Notiz = item.Note
                    .Ort = item.City
                    .PLZ = item.PostCode
                    .PreisBrutto = item.PriceBrutto
                    .PreisNetto = item.PriceNetto
                    .Strasse = item.Street
                    .Titel = item.Title
                    .TrackingId = item.TrackingId
                    .TypUID = item.TypeUID
                    .VersandinfoUID = item.DeliveryUID
                    .Versendedatum = item.SentDate
                    .VorgangUID = item.ProcessUID
                    .Zusatz = item.AdditionalInfo
                End With
            Next
        End Sub

        ''' <summary>
        ''' Matching rows are loaded and then removed; ids with no stored row are ignored.
        ''' </summary>
        Private Sub SaveDeletedDeliveries(context As Entities)
            context.VersandinfosSet.RemoveRange(
                context.VersandinfosSet _
                    .Where(Function(x) _deletedDeliveries.Contains(x.VersandinfoUID)) _
                    .ToList)
        End Sub

        ''' <summary>
        ''' The Select is lazy, and AddRange enumerates it to create one entity per pending item; a
        ''' new field must be added here, in SaveChangedDeliveries and in GetDeliveries alike.
        ''' </summary>
        Private Sub SaveNewDeliveries(context As Entities)
            Dim deliveries = _newDeliveries.Select(Function(x) _
                                                   New Versandinfos _
                                                   With _
                                                   {
                                                        .AbteilungUID = x.DepartmentUID,
                                                        .AdresseUID = x.AddressUID,
                                                        .BearbeiterUID = x.EditorUID,
                                                        .Bestelldatum = x.OrderDate,
                                                        .BetriebUID = x.BusinessUID,
                                                        .Empfänger = x.Receiver,
                                                        .Inhalt = x.Content,
                                                        .KundeUID = x.CustomerUID,
                                                        .MwSt = x.Tax,
                                                        .Notiz = x.Note,
                                                        .Ort = x.City,
                                                        .PLZ = x.PostCode,
                                                        .PreisBrutto = x.PriceBrutto,
                                                        .PreisNetto = x.PriceNetto,
                                                        .Strasse = x.Street,
                                                        .Titel = x.Title,
                                                        .TrackingId = x.TrackingId,
                                                        .TypUID = x.TypeUID,
                                                        .VersandinfoUID = x.DeliveryUID,
                                                        .Versendedatum = x.SentDate,
                                                        .VorgangUID = x.ProcessUID,
                                                        .Zusatz = x.AdditionalInfo
                                                   }
                                                 )
            context.VersandinfosSet.AddRange(deliveries)
        End Sub

    End Class
End Namespace
