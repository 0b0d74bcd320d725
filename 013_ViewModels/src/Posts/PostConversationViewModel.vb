' Backs a discussion thread attached to one or more linked records. The caller supplies typed
' links, one link type is chosen as the default and selected, and posts for the selected links are
' fetched from the repository on a background task and exposed as Posts. Changing a link's
' selection reloads the posts, and a version counter discards results from superseded loads. Every
' assignment of Posts rebuilds the list of distinct participants, which CreateMessage uses to
' decide who receives a new post and who gets push notifications. LoadPostsAsync with links must
' run before CreateMessage, because posting requires the link type, id and employment to be set.
Imports System.Collections.ObjectModel
Imports Models
Imports Models.Common.Collections
Imports Models.Posts
Imports ViewModels.Services

Namespace Posts
Partial Public Class PostConversationViewModel
    Inherits ViewModelBase

    Private _repository As IPostsRepository
    Private _pushNotificationsCommand As PushNotifications.IPushNotificationCommand

    ''' <summary>
    ''' The repository is passed through ArgumentNull, while services and the push command may stay
    ''' Nothing; their uses below are guarded with null-conditional calls or Nothing checks.
    ''' </summary>
    Public Sub New(repository As IPostsRepository, Optional services As IServicesFactory = Nothing, Optional pushNotificationsCommand As PushNotifications.IPushNotificationCommand = Nothing)
        _repository = Me.ArgumentNull(repository)
        SetServices(services)
        _pushNotificationsCommand = pushNotificationsCommand
    End Sub

    Private _Posts As New Models.Common.Collections.ObservableCollection(Of ConversationPost)
    Public Property Posts() As Models.Common.Collections.ObservableCollection(Of ConversationPost)
        Get
            Return _Posts
        End Get
        Set(ByVal value As Models.Common.Collections.ObservableCollection(Of ConversationPost))
            ' Replacing Posts rebuilds the participant list, so _currentConversationMember follows
            ' every new collection; code that only adds items to the existing collection must call
            ' RefreshConversationMember itself.
            If Not Equals(_Posts, value) Then
                _Posts = value
                OnPropertyChanged()
                RefreshConversationMember()
            End If
        End Set
    End Property

    Private _Links As New Models.Common.Collections.ObservableCollection(Of SelectablePostLink)
    Public Property Links() As Models.Common.Collections.ObservableCollection(Of SelectablePostLink)
        Get
            Return _Links
        End Get
        Set(ByVal value As Models.Common.Collections.ObservableCollection(Of SelectablePostLink))
            If Not Equals(_Links, value) Then
                ' Handlers move from the old collection's items to the new one's, so selection
                ' changes in a discarded collection no longer trigger reloads; only items present
                ' at assignment get wired.
                RemoveLinkHandlers(_Links)
                _Links = value
                AddLinkHandlers(_Links)
                OnPropertyChanged()
            End If
        End Set
    End Property
    Private Sub AddLinkHandlers(links As IEnumerable(Of SelectablePostLink))
        If links IsNot Nothing AndAlso links.Count Then
            For Each item In links
                AddHandler item.IsSelectedChanged, AddressOf IsPostLinkSelectedChanged
            Next
        End If
    End Sub

    Private Sub RemoveLinkHandlers(links As IEnumerable(Of SelectablePostLink))
        If links IsNot Nothing AndAlso links.Count Then
            For Each item In links
                RemoveHandler item.IsSelectedChanged, AddressOf IsPostLinkSelectedChanged
            Next
        End If
    End Sub

    Private Sub IsPostLinkSelectedChanged()
        ' Any selection change re-queries posts for all currently selected links, so with several
        ' links selected the repository receives all of them.
        ReloadPostsAsync()
    End Sub

#Region "Conversation Member"
    Private Class PostConversationMember
        Public Property EmploymentId As Guid
        Public Property Name As String
        Public Property Color As Integer
        Public Property Icon As Byte()
        ''' <summary>
        ''' Set for every creator who is not the linked employment, or for all creators when no
        ''' linked employment is set.
        ''' </summary>
        Public Property Leader As Boolean
    End Class

    Private _currentConversationMember As IEnumerable(Of PostConversationMember)

    Private Sub RefreshConversationMember()
        If _Posts IsNot Nothing Then
            _currentConversationMember = GetPostConversationMember(_Posts)
        Else
            ' An empty array rather than Nothing lets the later Any and Where calls in
            ' CreateMessage run without a null check.
            _currentConversationMember = New PostConversationMember() {}
        End If
    End Sub
#End Region

    Private _linkEmploymentId As Guid?
    Private _linkType As PostLinkType?
    Private _linkId As Guid?

    Public ReadOnly Property PostLinksSet As Boolean
        Get
            ' True only after LoadPostsAsync received a non-empty link list; CreateMessage does
            ' nothing until then.
            Return _linkEmploymentId.HasValue AndAlso _linkType.HasValue AndAlso _linkId.HasValue
        End Get
    End Property

    Private Sub LoadPostLinks(links As IEnumerable(Of Generic.KeyValuePair(Of PostLinkType, Guid)))
        If links IsNot Nothing AndAlso links.Count > 0 Then
            Dim newLinks As New Models.Common.Collections.ObservableCollection(Of SelectablePostLink)
            ' Every link whose type equals the default type starts selected and is sorted to the
            ' front; e.g. links WorkItem, Absence, Request become Request (selected), then
            ' WorkItem and Absence, since the stable sort keeps their order. The display name
            ' comes from the enum names service, otherwise from the enum's ToString.
            Dim defaultLinkType = GetDefaultLinkType(links)
            For Each item In links
                newLinks.Add(New SelectablePostLink() With {
                             .IsSelected = item.Key = defaultLinkType,
                             .LinkId = item.Value,
                             .LinkType = item.Key,
                             .Name = If(ServicesFactory?.GetEnumNamesService()?.GetName(item.Key), item.Key.ToString)})
            Next
            Me.Links = New Models.Common.Collections.ObservableCollection(Of SelectablePostLink)(newLinks.OrderByDescending(Function(s) s.IsSelected))
        Else
            Me.Links = New Models.Common.Collections.ObservableCollection(Of SelectablePostLink)
        End If
    End Sub

    ''' <summary>
    ''' Priority order: Request, Absence, ExpenseClaim, EmployeeNumber, WorkItem; otherwise the first
    ''' link's type (a task's, meeting's or plan's single link).
    ''' </summary>
    Private Function GetDefaultLinkType(links As IEnumerable(Of Generic.KeyValuePair(Of PostLinkType, Guid))) As PostLinkType
        ' Links must be non-empty because First is called in the fallback; both callers check
        ' this. E.g. types Absence and WorkItem give Absence, and a list with none of the five
        ' listed types gives its first entry's type.
        Dim linkTypes = links.Select(Function(s) s.Key)
        If linkTypes.Contains(PostLinkType.Request) Then
            Return PostLinkType.Request
        ElseIf linkTypes.Contains(PostLinkType.Absence) Then
            Return PostLinkType.Absence
        ElseIf linkTypes.Contains(PostLinkType.ExpenseClaim) Then
            Return PostLinkType.ExpenseClaim
        ElseIf linkTypes.Contains(PostLinkType.EmployeeNumber) Then
            Return PostLinkType.EmployeeNumber
        ElseIf linkTypes.Contains(PostLinkType.WorkItem) Then
            Return PostLinkType.WorkItem
        Else
            Return links.First().Key
        End If
    End Function

    Private Function GetSelectedLinkTypes() As IEnumerable(Of Generic.KeyValuePair(Of Models.Posts.PostLinkType, Guid))
        ' Built as a list here, so the background query in LoadPostsAsync works on a fixed set
        ' even if the selection changes meanwhile.
        Dim result As New List(Of Generic.KeyValuePair(Of Models.Posts.PostLinkType, Guid))
        For Each item In _Links.Where(Function(s) s.IsSelected)
            result.Add(New Generic.KeyValuePair(Of Models.Posts.PostLinkType, Guid)(item.LinkType, item.LinkId))
        Next
        Return result
    End Function

    Public Sub ClearPosts()
        ' Goes through the setters so change notifications fire, the member list resets and link
        ' handlers are detached.
        Posts = New Models.Common.Collections.ObservableCollection(Of ConversationPost)
        Links = New Models.Common.Collections.ObservableCollection(Of SelectablePostLink)
    End Sub

    Private Function GetPostConversationMember(postItems As IEnumerable(Of Models.Posts.Post)) As IEnumerable(Of PostConversationMember)
        Dim result As New Dictionary(Of Guid, PostConversationMember)
        ' The first post of each creator supplies name, colour and icon; later posts by the same
        ' creator are ignored, and members keep the order of first appearance.
        For Each item In postItems
            If Not result.ContainsKey(item.CreatorId) Then
                result.Add(item.CreatorId, New PostConversationMember() With {
                           .EmploymentId = item.CreatorId,
                           .Color = item.CreatorColor,
                           .Icon = item.CreatorIcon,
                           .Name = item.CreatorName,
                           .Leader = Not _linkEmploymentId.HasValue OrElse item.CreatorId <> _linkEmploymentId.Value})
            End If
        Next
        Return result.Values.ToList
    End Function

    Public Async Function LoadPostsAsync(linkType As PostLinkType, linkId As Guid, linkEmploymentId As Guid) As Task
        ' A counter rather than a flag, because the overloads nest: this one raises it to 1, the
        ' inner overload to 2, and busy ends only after both Finally blocks have run.
        BusyOperations += 1
        Try
            Await LoadPostsAsync(New Generic.KeyValuePair(Of PostLinkType, Guid)() {
                                 New Generic.KeyValuePair(Of PostLinkType, Guid)(linkType, linkId)}, linkEmploymentId)
        Catch ex As Exception
            ServicesFactory?.GetExceptionHandler()?.HandleException(ServicesFactory?.GetLocalizationService()?.ErrorLoadingPosts, ex, NameOf(LoadPostsAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function
    Public Async Function LoadPostsAsync(links As IEnumerable(Of Generic.KeyValuePair(Of PostLinkType, Guid)), linkEmploymentId As Guid) As Task
        BusyOperations += 1
        Try
            If links IsNot Nothing AndAlso links.Count > 0 Then
                _linkEmploymentId = linkEmploymentId
                _linkType = GetDefaultLinkType(links)
                ' Takes the id of the first link with the default type, which is always present
                ' since the default type comes from these links; e.g. (Request, A), (Request, B)
                ' gives A.
                _linkId = links.FirstOrDefault(Function(s) s.Key = _linkType.Value).Value
                LoadPostLinks(links)
                Await LoadPostsAsync()
            Else
                ' Nothing or an empty list resets all link state and clears posts, so PostLinksSet
                ' becomes False.
                _linkEmploymentId = Nothing
                _linkType = Nothing
                _linkId = Nothing
                ClearPosts()
            End If
            ' Raised on both branches because PostLinksSet is computed from the three link fields.
            OnPropertyChanged(NameOf(PostLinksSet))
        Catch ex As Exception
            ServicesFactory?.GetExceptionHandler()?.HandleException(ServicesFactory?.GetLocalizationService()?.ErrorLoadingPosts, ex, NameOf(LoadPostsAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Private _loadVersion As Integer

    Private Async Function LoadPostsAsync() As Task
        ' Each call takes a new version and only the latest may assign Posts; e.g. if load 1
        ' finishes after load 2 started, _loadVersion is already 2 and load 1's result is dropped.
        _loadVersion += 1
        Dim version = _loadVersion
        Dim links = GetSelectedLinkTypes()
        Dim loadedPosts = Await Task.Factory.StartNew(
            Function()
                Dim userEmploymentId = ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentId
                ' Without a current user employment the thread shows as empty instead of querying.
                If userEmploymentId Is Nothing Then Return New Models.Common.Collections.ObservableCollection(Of ConversationPost)
                Dim conversations As IEnumerable(Of ConversationPost) = _repository.GetPosts(links).Select(Function(post) ConversationPost.Create(post, userEmploymentId.Value)).OrderBy(Function(s) s.CreatedAt)
                Return New Models.Common.Collections.ObservableCollection(Of ConversationPost)(conversations)
            End Function)
        If version = _loadVersion Then Posts = loadedPosts
    End Function

    ''' <summary>
    ''' An Async Sub cannot be awaited by the selection handler, so exceptions are handled here
    ''' instead of escaping to the caller's context.
    ''' </summary>
    Public Async Sub ReloadPostsAsync()
        Try
            Await LoadPostsAsync()
        Catch ex As Exception
            ServicesFactory?.GetExceptionHandler()?.HandleException(ServicesFactory?.GetLocalizationService()?.ErrorLoadingPosts, ex, NameOf(ReloadPostsAsync))
        End Try
    End Sub

    Public Sub AddPostsReceiver(userEmploymentId As Guid)
        ' Acts only while the thread is visible, has posts and has a linked employment.
        If _Posts IsNot Nothing AndAlso _Posts.Count > 0 AndAlso _linkEmploymentId <> Guid.Empty Then
            If _PostsVisible Then
                ' The user becomes a receiver of every shown post that lacks them, except their
                ' own posts, and one SaveChanges covers the whole batch.
                For Each post In _Posts.
                    Where(Function(s) Not s.Receivers.Select(Function(e) e.EmploymentId).Contains(userEmploymentId))
                    If post.CreatorId <> userEmploymentId Then
                        _repository.AddPostReceiver(post, userEmploymentId)
                    End If
                Next
                _repository.SaveChanges()
            End If
        End If
    End Sub

    Private _PostsVisible As Boolean
    Public Property PostsVisible() As Boolean
        Get
            Return _PostsVisible
        End Get
        Set(ByVal value As Boolean)
            If _PostsVisible <> value Then
                _PostsVisible = value
                OnPropertyChanged()
            End If
        End Set
    End Property

    Private _newText As String

    Public Property NewText() As String
        Get
            Return _newText
        End Get
        Set(ByVal value As String)
            If Not Equals(_newText, value) Then
                _newText = value
                OnPropertyChanged()
                OnPropertyChanged(NameOf(HasText))
            End If
        End Set
    End Property

    Public ReadOnly Property HasText As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(_newText)
        End Get
    End Property

    ''' <summary>
    ''' The ByRef flag lets handlers veto push notifications: it starts True, any handler can set it
    ''' False, and the value after all handlers ran is used.
    ''' </summary>
    Public Event CheckSendPushNotification(sender As Object, ByRef sendPush As Boolean)
    Private Function OnCheckSendPushNotification() As Boolean
        Dim onCheckSendPushNotificationEventArgs As Boolean = True
        RaiseEvent CheckSendPushNotification(Me, onCheckSendPushNotificationEventArgs)
        Return onCheckSendPushNotificationEventArgs
    End Function

    Public Sub CreateMessage()
        If HasText AndAlso PostLinksSet Then
            Dim userEmployment = ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentData
            If userEmployment Is Nothing Then Exit Sub
            ' Reuses the thread's root id from an existing post; with no posts the id is the Guid
            ' default and a new root post is created for the default link.
            Dim rootId = _Posts.Select(Function(s) s.RootId).FirstOrDefault
            If rootId = Nothing Then rootId = _repository.CreateRootPost(_LinkType, _linkId, userEmployment.EmploymentUID)
            Dim lastPost = _Posts.OrderByDescending(Function(s) s.CreatedAt).FirstOrDefault
            ' ParentId chains the new post to the newest existing one, or to the root when the
            ' thread is empty.
            Dim post As New ConversationPost(userEmployment?.EmploymentUID) With {.CreatedAt = Date.Now, .CreatorColor = userEmployment.EmployeeColor, .CreatorIcon = userEmployment.EmployeeFoto, .CreatorId = userEmployment.EmploymentUID, .CreatorName = userEmployment.EmployeeName, .Id = Guid.NewGuid, .RootId = rootId, .ParentId = If(lastPost?.Id, rootId), .Text = _newText, .LinkType = _linkType}
            _repository.Add(post)
            _Posts.Add(post)
            ' The post was added directly to _Posts, bypassing the setter, so the member list is
            ' refreshed here to include the sender.
            RefreshConversationMember()
            ' True when the sender is a Leader member, i.e. not the linked employment; such posts
            ' are addressed to the linked employment.
            Dim hasConversatedMembers = _currentConversationMember.Any(Function(s) s.EmploymentId = userEmployment.EmploymentUID AndAlso s.Leader)
            If hasConversatedMembers Then
                post.ReceiverId = _linkEmploymentId
            End If
            _repository.SaveChanges()
            If _pushNotificationsCommand IsNot Nothing AndAlso OnCheckSendPushNotification() Then
                Dim pushNotifications As New List(Of Models.PushNotifications.PushNotification)
                ' Notifications go to the other side: a Leader sender notifies non-Leader members,
                ' otherwise Leader members are notified; e.g. when the linked employee posts,
                ' hasConversatedMembers is False and every other participant is notified.
                For Each admin In _currentConversationMember.Where(Function(s) s.Leader = Not hasConversatedMembers)
                    pushNotifications.Add(New Models.PushNotifications.PushNotification() With {.EmploymentId = admin.EmploymentId, .Titel = $"Neuer Post von {userEmployment.EmployeeName}", .Text = _newText})
                Next
                ' The returned task is not awaited, so sending continues after CreateMessage
                ' returns.
                _pushNotificationsCommand.SendNotificationsAsync(pushNotifications)
            End If
            ' Clearing the text also raises the HasText change, so HasText reads False until new
            ' text is entered.
            NewText = String.Empty
        End If
    End Sub
End Class
End Namespace
