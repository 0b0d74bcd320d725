Namespace Feeds

    ''' <summary>
    ''' The repository for stickers assigned to feed's.
    ''' </summary>
    Public Interface IFeedStickersRepository

        Sub Add(sticker As FeedSticker)
        Sub Delete(sticker As FeedSticker)
        Sub MarkAsChanged(sticker As FeedSticker)

        ''' <summary>
        ''' Loads the stickers of several feeds in one call, selected by feed id rather than sticker
        ''' id.
        ''' </summary>
        Function GetFeedStickers(feedIds As IEnumerable(Of Guid)) As IEnumerable(Of FeedSticker)

        Sub ClearChanges()
        Sub SaveChanges()

    End Interface
End Namespace
