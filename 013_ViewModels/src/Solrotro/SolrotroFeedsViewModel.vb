Option Strict On
Imports Models.Common
Imports Models.Feeds
Imports Models.Solrotro
Imports HumanResourcesEnums
Imports ViewModels.Feeds.Commands
Imports ViewModels.Tasks
Imports ViewModels.CustomerManagement
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Common.Commands
Imports ViewModels.Notes
Imports ViewModels.Services
Imports ViewModels.Solrotro.SolrotroModels

Namespace Solrotro
    Public Class SolrotroFeedsViewModel
        Inherits ViewModels.Feeds.FeedsViewModelBase

#Region "Constructor"
        Public Sub New(repository As ISolrotroUnitOfWork, employmentUID As Guid,
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing,
                       Optional feedEntryCommand As IFeedEntryCommand = Nothing,
                       Optional editTaskCommand As IEditTaskCommand = Nothing,
                       Optional editCustomerCommand As IEditCustomerCommand = Nothing,
                       Optional editCustomerProjectCommand As IEditCustomerProjectCommand = Nothing,
                       Optional editMeetingCommand As IEditMeetingCommand = Nothing,
                       Optional editStickersCommand As IEditStickersCommand = Nothing,
                       Optional editLinkedNotesCommand As IEditLinkedNotesCommand = Nothing,
                       Optional showFeedCommand As IShowFeedCommand = Nothing,
                       Optional loadingNotificationService As ILoadingNotificationService = Nothing,
                       Optional lazyLoadingService As ILazyLoadingService = Nothing)
            MyBase.New(repository, exceptionHandler, localizationService, employmentUID, ProgrammIds.Solrotro, feedEntryCommand,
                       editTaskCommand, editMeetingCommand, editCustomerCommand, editCustomerProjectCommand,
                       editStickersCommand, editLinkedNotesCommand, showFeedCommand, loadingNotificationService)
            _employmentUID = employmentUID
            _lazyLoadingService = lazyLoadingService
            AddHandler ReadMarkCreated, AddressOf OnReadMarkCreated
        End Sub

        Private _lazyLoadingService As ILazyLoadingService

        Private Sub OnReadMarkCreated(feedId As Guid)

            'if a feed read was given, we need to remove the feedId from the list of unread ids and decrease the new items counter

            RemoveUnreadFeedFromItems(_feedsByCustomerProject, feedId)
            RemoveUnreadFeedFromItems(_feedsByEvent, feedId)
            RemoveUnreadFeedFromItems(_feedsByMeeting, feedId)
            RemoveUnreadFeedFromItems(_feedsBySender, feedId)
            RemoveUnreadFeedFromItems(_feedsByTeam, feedId)

            CalculateUnreadFeeds()

        End Sub

        Private Sub RemoveUnreadFeedFromItems(list As IEnumerable(Of SolrotroFeedGroup), feedId As Guid)

            If list IsNot Nothing Then

                For Each item In list
                    If item.UnreadFeedsInGroup.Contains(feedId) Then
                        item.UnreadFeedsInGroup.Remove(feedId)
                        item.NewItems -= 1
                    End If
                Next

            End If

        End Sub

#End Region

#Region "Properties"
        Private _showFeedsOnHold As Boolean = True
        Private _showReadFeeds As Boolean = True
        Private _showReadFeedsOfLastDays As Integer = 30
        Private _showUnreadFeeds As Boolean = True

        Public Property ShowFeedsOnHold As Boolean
            Get
                Return _showFeedsOnHold
            End Get
            Set(value As Boolean)
                If _showFeedsOnHold <> value Then
                    _showFeedsOnHold = value
                    OnPropertyChanged("ShowFeedsOnHold")
                End If
            End Set
        End Property

        Public Property ShowReadFeeds As Boolean
            Get
                Return _showReadFeeds
            End Get
            Set(value As Boolean)
                If _showReadFeeds <> value Then
                    _showReadFeeds = value
                    OnPropertyChanged("ShowReadFeeds")
                End If
            End Set
        End Property

        Public Property ShowReadFeedsOfLastDays As Integer
            Get
                Return _showReadFeedsOfLastDays
            End Get
            Set(value As Integer)
                If _showReadFeedsOfLastDays <> value Then
                    _showReadFeedsOfLastDays = value
                    OnPropertyChanged("ShowReadFeedsOfLastDays")
                End If
            End Set
        End Property

        Public Property ShowUnreadFeeds As Boolean
            Get
                Return _showUnreadFeeds
            End Get
            Set(value As Boolean)
                If _showUnreadFeeds <> value Then
                    _showUnreadFeeds = value
                    OnPropertyChanged("ShowUnreadFeeds")
                End If
            End Set
        End Property

        Private Shadows _allFeeds As List(Of Feed)
        Private Shadows _receivers As List(Of Receiver)

        Private _feedsByCustomerProject As List(Of SolrotroFeedGroup)
        Private _feedsByEvent As List(Of SolrotroFeedGroup)
        Private _feedsByMeeting As List(Of SolrotroFeedGroup)
        Private _feedsBySender As List(Of SolrotroFeedGroup)
        Private _feedsByTeam As List(Of SolrotroFeedGroup)

        Public ReadOnly Property FeedsByCustomerProject As IEnumerable(Of SolrotroFeedGroup)
            Get
                Return _feedsByCustomerProject
            End Get
        End Property

        Public ReadOnly Property FeedsByEvent As IEnumerable(Of SolrotroFeedGroup)
            Get
                Return _feedsByEvent
            End Get
        End Property

        Public ReadOnly Property FeedsByMeeting As IEnumerable(Of SolrotroFeedGroup)
            Get
                Return _feedsByMeeting
            End Get
        End Property

        Public ReadOnly Property FeedsBySender As IEnumerable(Of SolrotroFeedGroup)
            Get
                Return _feedsBySender
            End Get
        End Property

        Public ReadOnly Property FeedsByTeam As IEnumerable(Of SolrotroFeedGroup)
            Get
                Return _feedsByTeam
            End Get
        End Property

        Private _selectedFeedGroup As SolrotroFeedGroup

        Public Property SelectedFeedGroup As SolrotroFeedGroup
            Get
                Return _selectedFeedGroup
            End Get
            Set(value As SolrotroFeedGroup)
                If Not Object.Equals(_selectedFeedGroup, value) Then
                    _selectedFeedGroup = value
                    OnPropertyChanged("SelectedFeedGroup")
                    SetFeedsForGroup(value)
                End If
            End Set
        End Property

        Private Sub SetFeedsForGroup(value As SolrotroFeedGroup)
            If value Is Nothing OrElse _allFeeds Is Nothing OrElse _allFeeds.Count = 0 Then
                Me.Feeds = New ObjectModel.ObservableCollection(Of Feed)
            Else
                Dim newFeeds As New List(Of Feed)
                Select Case value.Category
                    Case SolrotroFeedCategories.Events
                        newFeeds = _allFeeds.Where(Function(x) x.EventUID.HasValue AndAlso x.EventUID.Value = value.GroupUID).ToList
                    Case SolrotroFeedCategories.Meetings
                        newFeeds = _allFeeds.Where(Function(x) x.MeetingUID.HasValue AndAlso x.MeetingUID.Value = value.GroupUID).ToList
                    Case SolrotroFeedCategories.Projects
                        newFeeds = _allFeeds.Where(Function(x) x.CustomerProjectUID.HasValue AndAlso x.CustomerProjectUID.Value = value.GroupUID).ToList
                    Case SolrotroFeedCategories.SingleConversation
                        Dim receiverIds = _receivers?.Where(Function(x) x.ReceiverType = EmpfängerTypen.Mitarbeiter AndAlso x.ReceiverUID = value.GroupUID).Select(Function(x) x.LinkUID)

                        newFeeds = _allFeeds.Where(Function(x) x.CreatorUID = value.GroupUID OrElse (receiverIds.Contains(x.FeedUID) AndAlso x.CreatorUID = _employmentUID)).ToList
                    Case SolrotroFeedCategories.TeamConversation
                        Dim receiverIds = _receivers?.Where(Function(x) x.ReceiverType = EmpfängerTypen.Collegentreffen AndAlso x.ReceiverUID = value.GroupUID).Select(Function(x) x.LinkUID)

                        newFeeds = _allFeeds.Where(Function(x) x.CreatorUID = value.GroupUID OrElse (receiverIds.Contains(x.FeedUID) AndAlso x.CreatorUID = _employmentUID)).ToList
                End Select

                Dim prd As New HashSet(Of Guid)
                Dim roots As New HashSet(Of Guid)
                newFeeds.ForEach(Sub(x)

                                     prd.Add(x.FeedUID)
                                     roots.Add(If(x.RootUID, x.FeedUID))

                                 End Sub)

                newFeeds.AddRange(_allFeeds.Where(Function(x) Not prd.Contains(x.FeedUID) AndAlso roots.Contains(If(x.RootUID, x.FeedUID))))
                Me.Feeds = New ObjectModel.ObservableCollection(Of Feed)(newFeeds)
            End If

        End Sub

#Region "Unread feeds"
        Private _totalUnreadFeeds As Integer
        Public Property TotalUnreadFeeds As Integer
            Get
                Return _totalUnreadFeeds
            End Get
            Private Set(value As Integer)
                If _totalUnreadFeeds <> value Then
                    _totalUnreadFeeds = value
                    OnPropertyChanged("TotalUnreadFeeds")
                End If
            End Set
        End Property

        Private _unreadFeedsInCustomerProjects As Integer
        Public Property UnreadFeedsInCustomerProjects As Integer
            Get
                Return _unreadFeedsInCustomerProjects
            End Get
            Set(value As Integer)
                If _unreadFeedsInCustomerProjects <> value Then
                    _unreadFeedsInCustomerProjects = value
                    OnPropertyChanged("UnreadFeedsInCustomerProjects")
                End If
            End Set
        End Property

        Private _unreadFeedsInEvents As Integer
        Public Property UnreadFeedsInEvents As Integer
            Get
                Return _unreadFeedsInEvents
            End Get
            Set(value As Integer)
                If _unreadFeedsInEvents <> value Then
                    _unreadFeedsInEvents = value
                    OnPropertyChanged("UnreadFeedsInEvents")
                End If
            End Set
        End Property

        Private _unreadFeedsInMeetings As Integer
        Public Property UnreadFeedsInMeetings As Integer
            Get
                Return _unreadFeedsInMeetings
            End Get
            Private Set(value As Integer)
                If _unreadFeedsInMeetings <> value Then
                    _unreadFeedsInMeetings = value
                    OnPropertyChanged("UnreadFeedsInMeetings")
                End If
            End Set
        End Property

        Private _unreadFeedsInSingleConversations As Integer
        Public Property UnreadFeedsInSingleConversations As Integer
            Get
                Return _unreadFeedsInSingleConversations
            End Get
            Private Set(value As Integer)
                If _unreadFeedsInSingleConversations <> value Then
                    _unreadFeedsInSingleConversations = value
                    OnPropertyChanged("UnreadFeedsInSingleConversations")
                End If
            End Set
        End Property

        Private _unreadFeedsInTeamConversations As Integer
        Public Property UnreadFeedsInTeamConversations As Integer
            Get
                Return _unreadFeedsInTeamConversations
            End Get
            Private Set(value As Integer)
                If _unreadFeedsInTeamConversations <> value Then
                    _unreadFeedsInTeamConversations = value
                    OnPropertyChanged("UnreadFeedsInTeamConversations")
                End If
            End Set
        End Property
#End Region
#End Region

#Region "Methods"
        Private Sub SetFeedData(data As FeedsResult)

            _allFeeds = data.Feeds
            _receivers = data.Receivers
            _feedsBySender = data.FeedsBySender
            _feedsByCustomerProject = data.FeedsByProject
            _feedsByEvent = data.FeedsByEvent
            _feedsByMeeting = data.FeedsByMeeting
            _feedsByTeam = data.FeedsByTeam

            Me.Feeds = New ObjectModel.ObservableCollection(Of Feed)

            OnPropertyChanged("FeedsByCustomerProject")
            OnPropertyChanged("FeedsByEvent")
            OnPropertyChanged("FeedsByMeeting")
            OnPropertyChanged("FeedsByTeam")
            OnPropertyChanged("FeedsBySender")

            CalculateUnreadFeeds()

        End Sub

        Public Function GetFeeds() As FeedsResult

            'feeds grouped by employee (feeds are grouped by sender)
            'feeds grouped by project (feeds are grouped by their project)
            'feeds grouped by event (feeds are grouped by their event)
            'feeds grouped by "Teams" (receiver is a team or a person is one or more teams)


            Dim lastDate = Date.Now.AddDays(-_showReadFeedsOfLastDays).Date

            Dim feeds = _repository.Feeds.GetEmploymentFeedsOfLastDays(_employmentUID, _showUnreadFeeds, _showFeedsOnHold, _showReadFeeds, lastDate, Date.Now).ToList

            Dim ids = feeds.Select(Function(x) x.FeedUID)

            Dim receivers = _repository.Receivers.GetReceivers(EmpfängerLinkTypen.Feed, ids)

            Dim feedReceivers = (From x In receivers Group By x.LinkUID Into Group).
                                          ToDictionary(Function(x) x.LinkUID, Function(x) x.Group.ToList)

            Dim feedsBySender = New List(Of SolrotroFeedGroup)
            Dim feedsByProject = New List(Of SolrotroFeedGroup)
            Dim feedsByEvent = New List(Of SolrotroFeedGroup)
            Dim feedsByMeeting = New List(Of SolrotroFeedGroup)
            Dim feedsByTeam = New List(Of SolrotroFeedGroup)

            For Each feed In feeds

                AddSingleConversationItem(feedReceivers, feedsBySender, feedsByTeam, feed)

                Select Case feed.LinkType
                    Case LinkTypes.CustomerProject
                        AddItemToList(feed.CustomerProjectUID, feed, feedsByProject, SolrotroFeedCategories.Projects, feed.CustomerProjectName, Nothing, -1)
                    Case LinkTypes.Event
                        AddItemToList(feed.EventUID, feed, feedsByEvent, SolrotroFeedCategories.Events, feed.EventName, Nothing, -1)
                    Case LinkTypes.Meeting
                        AddItemToList(feed.MeetingUID, feed, feedsByMeeting, SolrotroFeedCategories.Meetings, feed.MeetingName, Nothing, -1)
                End Select

            Next


            Return New FeedsResult(feeds, feedsBySender, feedsByProject, feedsByEvent, feedsByMeeting, feedsByTeam,
                                   feedReceivers.Values.SelectMany(Function(x) x).ToList)
        End Function

        Private Sub AddSingleConversationItem(feedReceivers As Dictionary(Of Guid, List(Of Receiver)), singleConversationFeeds As List(Of SolrotroFeedGroup), feedsByTeam As List(Of SolrotroFeedGroup), feed As Feed)

            Dim fr As List(Of Receiver) = Nothing

            'if this employee sent the feed we load all receivers
            If feed.CreatorUID = _employmentUID Then
                If feedReceivers.TryGetValue(feed.FeedUID, fr) Then
                    For Each receiver In fr
                        Dim category = GetCategoryType(receiver)
                        AddItemToList(receiver.ReceiverUID, feed, If(category = SolrotroFeedCategories.SingleConversation, singleConversationFeeds, feedsByTeam), category, receiver.ReceiverName, receiver.ReceiverIcon, receiver.ReceiverColor)
                    Next
                End If
            Else
                AddItemToList(feed.CreatorUID, feed, singleConversationFeeds, SolrotroFeedCategories.SingleConversation, feed.CreatorName, feed.CreatorImage, feed.CreatorColor)
            End If
        End Sub

        Private Function GetCategoryType(receiver As Receiver) As SolrotroFeedCategories
            If receiver.ReceiverType <> EmpfängerTypen.Mitarbeiter Then
                Return SolrotroFeedCategories.TeamConversation
            Else
                Return SolrotroFeedCategories.SingleConversation
            End If
        End Function

        Private Function AddItemToList(id As Guid?, feed As Feed, groupFeeds As List(Of SolrotroFeedGroup), category As SolrotroFeedCategories, name As String, icon() As Byte, color As Integer) As List(Of SolrotroFeedGroup)

            If id.HasValue Then
                Dim data = groupFeeds.FirstOrDefault(Function(x) x.GroupUID = id.Value)

                If data Is Nothing Then
                    data = New SolrotroFeedGroup With {
                        .Category = category,
                        .Color = color,
                        .GroupIcon = icon,
                        .GroupName = name,
                        .GroupUID = id.Value
                    }
                    groupFeeds.Add(data)
                End If

                If Not feed.HasBeenRead AndAlso feed.CreatorUID <> _employmentUID Then
                    data.UnreadFeedsInGroup.Add(feed.FeedUID)
                    data.NewItems += 1
                End If

                If feed.IsOnHold Then
                    data.ItemsOnHold += 1
                End If
            End If

            Return groupFeeds

        End Function

        Private Sub CalculateUnreadFeeds()
            TotalUnreadFeeds = If(_allFeeds Is Nothing OrElse _allFeeds.Count = 0, 0, _allFeeds.Where(Function(x) Not x.HasBeenRead AndAlso x.CreatorUID <> _employmentUID).Count)
            UnreadFeedsInCustomerProjects = GetUnreadItemsCount(_feedsByCustomerProject)
            UnreadFeedsInEvents = GetUnreadItemsCount(_feedsByEvent)
            UnreadFeedsInMeetings = GetUnreadItemsCount(_feedsByMeeting)
            UnreadFeedsInSingleConversations = GetUnreadItemsCount(_feedsBySender)
            UnreadFeedsInTeamConversations = GetUnreadItemsCount(_feedsByTeam)
        End Sub

        Private Function GetUnreadItemsCount(list As IEnumerable(Of SolrotroFeedGroup)) As Integer
            If list IsNot Nothing AndAlso list.Count <> 0 Then
                Return list.SelectMany(Function(x) x.UnreadFeedsInGroup).Distinct.Count
            Else
                Return 0
            End If
        End Function
#End Region

#Region "Refresh data"

        Public Event FeedsRefreshed()

        Private Sub MergeCategories(oldGroups As List(Of SolrotroFeedGroup), newGroups As IEnumerable(Of SolrotroFeedGroup))
            If oldGroups Is Nothing OrElse newGroups Is Nothing Then
                Exit Sub
            End If

            Dim d = oldGroups.ToDictionary(Function(x) x.GroupUID, Function(x) x)
            Dim f As SolrotroFeedGroup = Nothing

            For Each g In newGroups
                If d.TryGetValue(g.GroupUID, f) Then
                    f.Color = g.Color
                    f.ItemsOnHold = g.ItemsOnHold
                    f.NewItems = g.NewItems
                    f.UnreadFeedsInGroup = g.UnreadFeedsInGroup
                Else
                    oldGroups.Add(g)
                End If
            Next
        End Sub
#End Region

        Protected Overrides Function GetNewFeedData() As CreateFeedPresets

            Dim presets As New CreateFeedPresets

            presets.FeedUID = Guid.NewGuid

            If _selectedFeedGroup Is Nothing Then Return presets

            Select Case _selectedFeedGroup.Category
                Case SolrotroFeedCategories.Events
                    presets.EventUID = _selectedFeedGroup.GroupUID
                Case SolrotroFeedCategories.Meetings
                    presets.MeetingUID = _selectedFeedGroup.GroupUID
                Case SolrotroFeedCategories.Projects
                    presets.CustomerProjectUID = _selectedFeedGroup.GroupUID
                Case SolrotroFeedCategories.SingleConversation
                    presets.ReceiverUID = _selectedFeedGroup.GroupUID
                Case SolrotroFeedCategories.TeamConversation
                    presets.TeamUIDs = {_selectedFeedGroup.GroupUID}
            End Select

            Return presets

        End Function

        Public Class FeedsResult
            Public Property Feeds As List(Of Feed)
            Public Property FeedsBySender As List(Of SolrotroFeedGroup)
            Public Property FeedsByProject As List(Of SolrotroFeedGroup)
            Public Property FeedsByEvent As List(Of SolrotroFeedGroup)
            Public Property FeedsByMeeting As List(Of SolrotroFeedGroup)
            Public Property FeedsByTeam As List(Of SolrotroFeedGroup)
            Public Property Receivers As List(Of Receiver)

            Public Sub New(feeds As List(Of Feed), feedsBySender As List(Of SolrotroFeedGroup), feedsByProject As List(Of SolrotroFeedGroup), feedsByEvent As List(Of SolrotroFeedGroup), feedsByMeeting As List(Of SolrotroFeedGroup), feedsByTeam As List(Of SolrotroFeedGroup), receivers As List(Of Receiver))
                Me.Feeds = feeds
                Me.FeedsBySender = feedsBySender
                Me.FeedsByProject = feedsByProject
                Me.FeedsByEvent = feedsByEvent
                Me.FeedsByMeeting = feedsByMeeting
                Me.FeedsByTeam = feedsByTeam
                Me.Receivers = receivers
            End Sub
        End Class

        Public Async Sub LoadFeedsInBackground()
            If _lazyLoadingService Is Nothing Then
                Await LoadFeedsAsync()
                Exit Sub
            End If

            Try
                _lazyLoadingService.AddLazyJobToStack(Of FeedsResult)(AddressOf GetFeeds, AddressOf SetFeedData)
            Catch ex As Exception
            End Try
        End Sub

        Public Async Function LoadFeedsAsync() As Task
            Try
                BusyOperations += 1

                _loadingNotificationService?.StartLoading(Me, Nothing)

                Dim data As FeedsResult = Await Task.Factory.StartNew(AddressOf GetFeeds)

                SetFeedData(data)

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, "LoadFeedsAsync")
            Finally
                BusyOperations -= 1
                _loadingNotificationService?.EndLoading(Me)
            End Try
        End Function

        Public Async Function RefreshFeedsAsync() As Task

            Try
                BusyOperations += 1

                Dim data As FeedsResult = Await Task.Factory.StartNew(AddressOf GetFeeds)

                _allFeeds = data.Feeds
                _receivers = data.Receivers

                MergeCategories(_feedsBySender, data.FeedsBySender)
                MergeCategories(_feedsByCustomerProject, data.FeedsByProject)
                MergeCategories(_feedsByEvent, data.FeedsByEvent)
                MergeCategories(_feedsByMeeting, data.FeedsByMeeting)
                MergeCategories(_feedsByTeam, data.FeedsByTeam)

                RaiseEvent FeedsRefreshed()

                CalculateUnreadFeeds()

            Catch ex As Exception

            Finally
                BusyOperations -= 1
            End Try

        End Function

    End Class
End Namespace
