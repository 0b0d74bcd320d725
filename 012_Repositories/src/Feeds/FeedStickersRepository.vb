' Keeps pending additions, edits and deletions of feed sticker links in memory and writes them to
' StickerLinksSet in one batch. Add, MarkAsChanged and Delete only record intent in three sets,
' and nothing reaches the database until SaveChanges. GetFeedStickers lays those pending sets over
' the stored rows, so callers see unsaved edits. SaveChanges then updates, removes and inserts
' rows in that order on a fresh context, commits, and empties the sets.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Feeds

Namespace Feeds
    Partial Public Class FeedStickersRepository
        Implements IFeedStickersRepository

        ''' <summary>
        ''' Called once per read or save, and each context it returns is disposed before that method
        ''' ends.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        Private _changedStickers As New HashSet(Of FeedSticker)
        ''' <summary>
        ''' Deletions are keyed by AssignmentUID, the column used to find stored rows, rather than
        ''' by sticker object.
        ''' </summary>
        Private _deletedStickers As New HashSet(Of Guid)
        Private _newStickers As New HashSet(Of FeedSticker)

        Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            _contextFactory = contextFactory
        End Sub


        Public Sub Add(sticker As FeedSticker) Implements IFeedStickersRepository.Add
            If Not sticker Is Nothing AndAlso Not _newStickers.Contains(sticker) Then
                _newStickers.Add(sticker)
            End If
        End Sub

        Public Sub Delete(sticker As FeedSticker) Implements IFeedStickersRepository.Delete
            If Not sticker Is Nothing Then
                ' A sticker that was never saved just leaves the insert set, and only a stored one
                ' needs a database delete.
                If _newStickers.Contains(sticker) Then
                    _newStickers.Remove(sticker)
                Else
                    _deletedStickers.Add(sticker.AssignmentUID)
                End If
                ' Dropping a pending edit keeps SaveChangedStickers from updating a row that is
                ' about to be removed.
                If _changedStickers.Contains(sticker) Then
                    _changedStickers.Remove(sticker)
                End If
            End If
        End Sub

        Public Sub MarkAsChanged(sticker As FeedSticker) Implements IFeedStickersRepository.MarkAsChanged
            ' New stickers are skipped because the insert already writes their current values.
            If Not sticker Is Nothing AndAlso Not _changedStickers.Contains(sticker) AndAlso Not _newStickers.Contains(sticker) Then
                _changedStickers.Add(sticker)
            End If
        End Sub

        Public Function GetFeedStickers(feedIds As IEnumerable(Of Guid)) As IEnumerable(Of FeedSticker) Implements IFeedStickersRepository.GetFeedStickers
            Using context As Entities = _contextFactory.Invoke
                ' Stored rows with these assignment UIDs are hidden, so the in-memory version
                ' replaces them or they vanish. Example: stored A and C in feed F, A edited, C
                ' deleted and new B in F give the stored rows minus A and C, plus the edited A and
                ' B.
                Dim unchangedChangedAssignmentUIDs As IEnumerable(Of Guid) = _changedStickers.Select(Function(x) x.AssignmentUID).Union(_deletedStickers)
                Dim result As List(Of FeedSticker) = GetStickers(context).Where(
                Function(x) feedIds.Contains(x.FeedUID) AndAlso Not unchangedChangedAssignmentUIDs.Contains(x.AssignmentUID)
                ).ToList
                ' Pending stickers are filtered by the same feed list, and any whose assignment
                ' UID is queued for deletion are left out.
                result.AddRange(_changedStickers.Union(_newStickers).Where(Function(x) Not _deletedStickers.Contains(x.AssignmentUID) AndAlso feedIds.Contains(x.FeedUID)))

                Return result
            End Using
        End Function

        Public Sub ClearChanges() Implements IFeedStickersRepository.ClearChanges
            _changedStickers.Clear()
            _deletedStickers.Clear()
            _newStickers.Clear()
        End Sub

        Public Sub SaveChanges() Implements IFeedStickersRepository.SaveChanges
            If _changedStickers.Count <> 0 OrElse _deletedStickers.Count <> 0 OrElse _newStickers.Count <> 0 Then
                Using context As Entities = _contextFactory.Invoke
                    ' Opening the connection up front keeps one connection open across the queries
                    ' and the commit that follow.
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    context.SaveChanges()
                    ' The sets are cleared only after context.SaveChanges returns, so a failed
                    ' commit leaves the pending changes in place.
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Stages the pending changes on a caller-supplied context without committing or clearing
        ''' them, so the caller must call context.SaveChanges and then ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedStickers.Count > 0 Then
                SaveChangedStickers(context)
            End If

            If _deletedStickers.Count > 0 Then
                SaveDeletedStickers(context)
            End If

            If _newStickers.Count > 0 Then
                SaveNewStickers(context)
            End If
        End Sub

        Private Sub SaveChangedStickers(context As Entities)
            Dim unchangedChangedAssignmentUIDs As IEnumerable(Of Guid) = _changedStickers.Select(Function(x) x.AssignmentUID)
            ' Loads the stored rows for all edited stickers in one query, and ToDictionary throws
            ' if two rows share an assignment UID.
            Dim dbStickersByAssignmentUIDs As Dictionary(Of Guid, StickerLinks) = context.StickerLinksSet.Where(
            Function(x) unchangedChangedAssignmentUIDs.Contains(x.ZuweisungUID)).ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
            Dim dbSticker As StickerLinks = Nothing

            For Each sticker As FeedSticker In _changedStickers
                ' An edited sticker with no stored row is skipped and is not inserted.
                If dbStickersByAssignmentUIDs.TryGetValue(sticker.AssignmentUID, dbSticker) Then
                    dbSticker.BeschäftigungUID = sticker.EmploymentUID
                    dbSticker.LinkTyp = HumanResourcesEnums.StickerLinktypen.Feed
                    dbSticker.LinkUID = sticker.FeedUID
                    dbSticker.Notiz = sticker.Note
                    dbSticker.StickerUID = sticker.StickerUID
                    dbSticker.ZuweisungUID = sticker.AssignmentUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedStickers(context As Entities)
            ' Rows are matched only by assignment UID, with no link type filter.
            context.StickerLinksSet.RemoveRange(context.StickerLinksSet.Where(Function(x) _deletedStickers.Contains(x.ZuweisungUID)).ToList)
        End Sub

        Private Sub SaveNewStickers(context As Entities)
            Dim newDbStickers As IEnumerable(Of StickerLinks) = _newStickers.Select(
            Function(x) New StickerLinks With {
                .BeschäftigungUID = x.EmploymentUID,
                .LinkTyp = HumanResourcesEnums.StickerLinktypen.Feed,
                .LinkUID = x.FeedUID,
                .Notiz = x.Note,
                .StickerUID = x.StickerUID,
                .ZuweisungUID = x.AssignmentUID
            })
            ' The projection is lazy and is only enumerated here, when the rows are handed to the
            ' set.
            context.StickerLinksSet.AddRange(newDbStickers)
        End Sub

        ''' <summary>
        ''' The stored feed sticker links as FeedSticker items; the query runs when the caller enumerates it.
        ''' </summary>
        Friend Shared Function GetStickers(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of FeedSticker)
            Return context.StickerLinksSet.Where(Function(x) x.LinkTyp = HumanResourcesEnums.StickerLinktypen.Feed).Select(Function(x) New FeedSticker With {
                .EmploymentUID = x.BeschäftigungUID,
                .FeedUID = x.LinkUID,
                .Note = x.Notiz,
                .StickerUID = x.StickerUID,
                .AssignmentUID = x.ZuweisungUID})
        End Function

    End Class
End Namespace
