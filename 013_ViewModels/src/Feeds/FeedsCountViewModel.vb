Imports Models.Feeds
Imports Models.Solrotro
Imports ViewModels.Feeds.Commands
Imports ViewModels.Feeds.Queries
Imports ViewModels.Services

Namespace Feeds
    ''' <summary>
    ''' How many feeds an object has for the user, and how many of them are unread; opens them
    ''' through the linked-feeds command.
    ''' </summary>
    Public Class FeedsCountViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Required. The constructor passes it to ArgumentNull, and LoadFeedsAsync reads
        ''' employments, receivers and feeds through it.
        ''' </summary>
        Private ReadOnly _repository As ISolrotroUnitOfWork
        ''' <summary>
        ''' Optional. When it is Nothing, ShowFeeds does nothing.
        ''' </summary>
        Private ReadOnly _showLinkedFeedsCommand As IShowLinkedFeedsCommand
        ''' <summary>
        ''' Holds the link from the last LoadFeedsAsync call, which ShowFeeds opens. Before any load
        ''' it keeps its type default.
        ''' </summary>
        Private _linkType As LinkTypes
        Private _linkUID As Guid

        Public Sub New(repository As ISolrotroUnitOfWork, Optional showLinkedFeedsCommand As IShowLinkedFeedsCommand = Nothing, Optional services As IServicesFactory = Nothing)
            _repository = ArgumentNull(repository, Nothing, ".ctor")
            _showLinkedFeedsCommand = showLinkedFeedsCommand
            SetServices(services)
        End Sub

        Private _feedsCount As Integer
        Public ReadOnly Property FeedsCount As Integer
            Get
                Return _feedsCount
            End Get
        End Property

        Private _unreadFeedsCount As Integer
        Public ReadOnly Property UnreadFeedsCount As Integer
            Get
                Return _unreadFeedsCount
            End Get
        End Property

        ''' <summary>
        ''' Counts the feeds about the object that the employment wrote or received.
        ''' </summary>
        Public Async Function LoadFeedsAsync(employmentUID As Guid, linkType As LinkTypes, linkUID As Guid) As Task
            ' These are stored before the Try, so ShowFeeds targets the new object even when
            ' loading fails and the counts keep their old values.
            _linkType = linkType
            _linkUID = linkUID
            Try
                ' It is raised inside the Try and lowered in Finally, so each call leaves
                ' BusyOperations as it found it.
                BusyOperations += 1
                ' The repository work runs on a pool thread, so the caller is not blocked while
                ' the queries run.
                Dim feeds = Await Task.Run(Function()
                                               Dim employment = _repository.Employments.GetItem(employmentUID)
                                               ' A missing employment gives Nothing for Teams,
                                               ' which the receivers query treats as no teams. Only
                                               ' feeds addressed to the employment itself then
                                               ' count as received.
                                               Dim received = _repository.Receivers.GetReceivedObjectIds(New GetEmploymentFeedReceiversQuery(employmentUID, employment?.Teams)).ToList()
                                               ' All three switches are on, and the day count
                                               ' reaches back to Date.MinValue, so read feeds of
                                               ' any age are counted.
                                               Return _repository.Feeds.GetItems(employmentUID, New FeedsForLinkedObjectQuery(employmentUID, received, linkType, linkUID, True, True, True, (Date.Today - Date.MinValue).Days)).ToList()
                                           End Function)
                _feedsCount = feeds.Count
                ' The unread count is taken in memory from the same list, so it never exceeds
                ' FeedsCount.
                _unreadFeedsCount = feeds.Where(Function(f) Not f.HasBeenRead).Count()
                OnPropertyChanged(NameOf(FeedsCount))
                OnPropertyChanged(NameOf(UnreadFeedsCount))
            Catch ex As Exception
                HandleException(ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Sub ShowFeeds()
            _showLinkedFeedsCommand?.ShowFeeds(_linkType, _linkUID)
        End Sub

    End Class
End Namespace
