Imports Models.Common
Imports Models.Repositories

Namespace Feeds

    ''' <summary>
    ''' A unit of work for feed lists.
    ''' </summary>
    ''' <remarks>
    ''' This unit of work contains the lightweight repositories for a feed.
    ''' Lightweigt means, that the repositories are used to list or access 
    ''' special feed informations without change its informations. So here 
    ''' is a extra IFeedsRepository defined.
    ''' Means, that this unit of work can be used to list some feed informations.
    ''' </remarks>
    Public Interface IFeedListUnitOfWork

        ''' <summary>
        ''' The employment repository to get specialized emplolyment informations.
        ''' </summary>
        ReadOnly Property Employments() As IGenericReadOnlyRepository(Of Employment, Guid)

        ''' <summary>
        ''' The feed list related repository.
        ''' </summary>
        ReadOnly Property Feeds() As IFeedsRepository

        ''' <summary>
        ''' The readmark's repository related to feed's.
        ''' </summary>
        ReadOnly Property ReadMarks() As IReadMarksRepository

        ''' <summary>
        ''' The stickers repository related to feed's.
        ''' </summary>
        ReadOnly Property Stickers() As IStickersRepository

        ''' <summary>
        ''' The sticker's repository related to feeds's.
        ''' </summary>
        ReadOnly Property FeedStickers() As IFeedStickersRepository

        ''' <summary>
        ''' Die Repository zur Abfrage der Empfänger eines Feeds.
        ''' </summary>
        ReadOnly Property Receivers() As IReceiversRepository
    End Interface
End Namespace
