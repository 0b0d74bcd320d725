' Buckets are recorded in memory as pending inserts, deletions (by UID) and updates, and are
' written through one context when SaveChanges runs. The save applies updates, then deletions,
' then inserts, and empties the pending sets only after the database save has returned. Reads open
' a fresh read-only context, project Buckets rows into Bucket objects, filter and materialize
' them, and then let FillLinks attach status names and icons. The public methods each create a
' context from the factory and dispose it, while SaveChanges(context) works on a context the
' caller owns and neither saves nor clears.
Imports Models.ScrumBuckets
Imports Models.Repositories
Imports Lorvator.DataModels.HumanResources
Namespace ScrumBuckets

''' <summary>
''' Verwaltet die Scrum-Buckets
''' </summary>
''' <remarks></remarks>
Public Class BucketRepository
    Implements IBucketRepository

#Region "Private fields"
    ''' <summary>
    ''' Called once per public save or read; the Using block in the calling method disposes each
    ''' context it returns.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' The HashSets use Bucket's own equality, and membership here decides whether Delete cancels
    ''' an insert or records a deletion.
    ''' </summary>
    Private _newBuckets As New HashSet(Of Bucket)
    ''' <summary>
    ''' Only UIDs are kept because deleted rows are looked up by key at save time.
    ''' </summary>
    Private _deletedBuckets As New HashSet(Of Guid)
    ''' <summary>
    ''' Buckets that are also in _newBuckets are never added here, because the insert already writes
    ''' their current values.
    ''' </summary>
    Private _changedBuckets As New HashSet(Of Bucket)
#End Region 'Private fields

#Region "Constructor"
    ''' <summary>
    ''' Konstruiert das Repository und setzt die Factory, die verwendet wird um den HumanResources-Datenbank-Kontext zu erstellen.
    ''' </summary>
    ''' <param name="ContextFactory">Die Factory-Methode um den Kontext zu erzeugen. Das Repository ruft nach getaner Arbeit die Dispose-Methode des Kontext auf.</param>
    ''' <remarks></remarks>
    Public Sub New(ContextFactory As Func(Of Entities))
        If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
        _contextFactory = ContextFactory
    End Sub
#End Region 'Constructor

#Region "Public Methods"

    Public Sub Add(bucket As Bucket) Implements IBucketRepository.Add
        ' Null and already pending buckets are ignored, so repeated Add calls still produce a
        ' single insert.
        If bucket Is Nothing OrElse _newBuckets.Contains(bucket) Then
            Return
        End If

        _newBuckets.Add(bucket)
    End Sub

    Public Sub Delete(bucket As Bucket) Implements IBucketRepository.Delete
        If bucket Is Nothing Then
            Return
        End If

        ' A bucket that was added but not saved has no row yet, so deleting it only cancels the
        ' insert.
        If _newBuckets.Contains(bucket) Then
            'Bucket soll doch nicht gespeichert werden
            _newBuckets.Remove(bucket)
        Else
            'Bucket aus der Liste der veränderten rausnehmen und zu den gelöschten aufnehmen
            _deletedBuckets.Add(bucket.BucketUID)
        End If
        ' This runs in both branches so that a deleted bucket is never updated at save time.
        _changedBuckets.Remove(bucket)
    End Sub

    Public Sub MarkAsChanged(bucket As Bucket) Implements IBucketRepository.MarkAsChanged
        ' New buckets are skipped because SaveNewBuckets reads their values when the save runs.
        If bucket Is Nothing OrElse _newBuckets.Contains(bucket) OrElse _changedBuckets.Contains(bucket) Then
            Return
        End If

        _changedBuckets.Add(bucket)
    End Sub

    ''' <summary>
    ''' Discards all pending work without touching the database.
    ''' </summary>
    Public Sub ClearChanges() Implements IBucketRepository.ClearChanges
        _newBuckets.Clear()
        _deletedBuckets.Clear()
        _changedBuckets.Clear()
    End Sub

    Public Sub SaveChanges() Implements IBucketRepository.SaveChanges
        Using context = _contextFactory()
            ' Opening the connection explicitly keeps one connection open for the queries in
            ' SaveChanges(context) and for the final save.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Cleared only after context.SaveChanges returned, so if the save throws, the pending
            ' sets stay filled for another attempt.
            ClearChanges()
        End Using
    End Sub

    Public Sub SaveChanges(context As Entities)
        ' Each step runs only if its set has entries, so an empty repository sends no queries.
        If _changedBuckets.Count > 0 Then
            SaveChangedBuckets(context)
        End If
        If _deletedBuckets.Count > 0 Then
            SaveDeletedBuckets(context)
        End If
        If _newBuckets.Count > 0 Then
            SaveNewBuckets(context)
        End If
    End Sub

    Public Function GetBuckets(Query As IQuery(Of Bucket)) As IEnumerable(Of Bucket) Implements IBucketRepository.GetBuckets
        Using context = _contextFactory()
            context.SetAsReadOnly()
            context.Database.Connection.Open()
            ' The filter works on Bucket properties of the projection, and ToList materializes the
            ' result before the context is disposed.
            Return FillLinks(context, GetBuckets(context).Where(Query.AsExpression()).ToList())
        End Using
    End Function

    Public Function GetBuckets(ids As IEnumerable(Of Guid)) As IList(Of Bucket) Implements IBucketRepository.GetBuckets
        Using context = _contextFactory()
            context.SetAsReadOnly()
            context.Database.Connection.Open()
            Dim buckets = GetBuckets(context)
            ' With an empty ids sequence no bucket matches, and an empty list is returned.
            Return FillLinks(context, buckets.Where(Function(x) ids.Contains(x.BucketUID)).ToList())
        End Using
    End Function

#End Region 'Public Methods

#Region "Private Methods"
    Private Sub SaveNewBuckets(context As Entities)
        ' Select is lazy: the projection runs when AddRange enumerates it, so the rows carry the
        ' values the buckets hold at save time.
        Dim neueBuckets = _newBuckets.Select(Function(x) New Buckets With {
                .Bezeichnung = x.Name, .BucketUID = x.BucketUID, .Farbe = x.Color, .Info = x.Info, .Kürzel = x.ShortName, .LinkTyp = x.LinkTyp, .LinkUID = x.LinkUID, .SortId = x.SortID
            })
        context.Buckets.AddRange(neueBuckets)
    End Sub

    Private Sub SaveDeletedBuckets(context As Entities)
        ' The BucketSetBuckets rows that refer to the deleted buckets are removed together with
        ' the buckets, and both removals go out with the single context.SaveChanges.
        context.BucketSetBuckets.RemoveRange(context.BucketSetBuckets.Where(Function(s) _deletedBuckets.Contains(s.BucketUID)))
        context.Buckets.RemoveRange(context.Buckets.Where(Function(s) _deletedBuckets.Contains(s.BucketUID)))
    End Sub

    Private Sub SaveChangedBuckets(context As Entities)
        Dim changedUIDs = _changedBuckets.Select(Function(x) x.BucketUID)
        ' The rows are keyed by UID. A changed bucket whose row no longer exists is not found by
        ' TryGetValue and is skipped without an insert.
        Dim dbBuckets = context.Buckets _
                               .Where(Function(x) changedUIDs.Contains(x.BucketUID)) _
                               .ToDictionary(Function(s) s.BucketUID, Function(s) s)
        Dim entitiesToSave As Buckets = Nothing
        'Dann alle veränderten übernehmen
        For Each changedBucket In _changedBuckets
            If dbBuckets.TryGetValue(changedBucket.BucketUID, entitiesToSave) Then
                With entitiesToSave
                    .Bezeichnung = changedBucket.Name
                    .BucketUID = changedBucket.BucketUID
                    .Farbe = changedBucket.Color
                    .Info = changedBucket.Info
                    .Kürzel = changedBucket.ShortName
                    .LinkTyp = changedBucket.LinkTyp
                    .LinkUID = changedBucket.LinkUID
                    .SortId = changedBucket.SortID
                End With
            End If

        Next
    End Sub

    ''' <summary>
    ''' The buckets without their link's name and icon, which FillLinks adds to the loaded
    ''' buckets: MySql.Data.Entity can't translate the state's lookup inside the query. The result
    ''' is bound to the context and must be materialized before it is disposed.
    ''' </summary>
    Private Function GetBuckets(context As Entities) As IQueryable(Of Bucket)
        Return From x In context.Buckets
               Select New Bucket With {
                          .BucketUID = x.BucketUID,
                          .Color = x.Farbe,
                          .Info = x.Info,
                          .LinkTyp = CType(x.LinkTyp, HumanResourcesEnums.ScrumBucketLinkTypen),
                          .LinkUID = x.LinkUID,
                          .Name = x.Bezeichnung,
                          .ShortName = x.Kürzel,
                          .SortID = x.SortId
                   }
    End Function

    ''' <summary>
    ''' Only LinkTyp AufgabenStatus resolves a status: with an empty LinkUID the name is an empty string and the
    ''' icon Nothing, other link types get "Nicht zugewiesen".
    ''' </summary>
    Private Function FillLinks(context As Entities, buckets As List(Of Bucket)) As List(Of Bucket)
        ' Example: buckets of type AufgabenStatus with LinkUID A, AufgabenStatus with Guid.Empty,
        ' and another type with B give stateIds [A], so only one status is queried.
        Dim stateIds = buckets.Where(Function(x) x.LinkTyp = HumanResourcesEnums.ScrumBucketLinkTypen.AufgabenStatus AndAlso Not x.LinkUID = Guid.Empty).Select(Function(x) x.LinkUID).Distinct().ToList()
        ' One query loads the name and medium icon of all referenced statuses instead of one query
        ' per bucket.
        Dim statusWerte = (From s In context.StatuswerteSet
                           Where stateIds.Contains(s.StatusUID)
                           Select New With {
                             .StatusUID = s.StatusUID,
                             .Bezeichnung = s.Bezeichnung,
                             .Image = s.Symbole.SymbolMittel
                           }).ToList()
        For Each bucket In buckets
            Dim state = If(bucket.LinkTyp = HumanResourcesEnums.ScrumBucketLinkTypen.AufgabenStatus AndAlso Not bucket.LinkUID = Guid.Empty,
                           statusWerte.FirstOrDefault(Function(s) s.StatusUID = bucket.LinkUID),
                           Nothing)
            ' When the status UID is not found, state is Nothing, so the bucket gets the same
            ' result as an empty LinkUID: no icon and an empty name.
            bucket.LinkIcon = If(state IsNot Nothing, state.Image, Nothing)
            bucket.LinkName = If(bucket.LinkTyp = HumanResourcesEnums.ScrumBucketLinkTypen.AufgabenStatus,
                                 If(state IsNot Nothing, state.Bezeichnung, String.Empty),
                                 "Nicht zugewiesen")
        Next
        ' The same list instance is returned, with its buckets modified in place.
        Return buckets
    End Function

#End Region 'Private Methods

End Class

End Namespace
