' Drives the conversation view for one use request. It loads that request's posts from the
' repository, oldest first, and exposes them with a selected post and a display side for each
' post. It also sends new posts or votes. LoadRequestConversationAsync must run first: it stores
' the request id that ReloadRequestConversationAsync reuses, and it fills Posts, which
' SendPostAndVote searches for the request post. SendPostAndVote either stores a plain comment
' through the repository or passes the vote and optional comment to the constructor's callback,
' then clears the inputs, reloads and calls OnSaveChanges.
Imports Models.Common.Collections
Imports Models.UseRequests
Imports ViewModels.Services

Namespace UseRequests
    Public Class UseRequestPostsConversationViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' The side a post is drawn on, as chosen by GetPostOrientation.
        ''' </summary>
        Public Enum PostOrientation
            FromLeft
            FromRight
        End Enum

        ''' <summary>
        ''' None means no vote is chosen. SendPostAndVote casts the numeric value to
        ''' EmploymentUseRequestVote and passes it to the vote callback, so these numbers are what
        ''' the callback receives.
        ''' </summary>
        Public Enum RequestVote
            None = -1
            Ok = 0
            Maybe = 1
            NotOk = 2
            CommitRequest = 21
            CheckRequest = 25
            DenyRequest = 29
        End Enum

        Private _repository As IUseRequestsRepository

        ''' <summary>
        ''' setVoteForUseRequest may be Nothing; then plain comments can still be stored, but
        ''' SendPostAndVote returns without action for votes.
        ''' </summary>
        Sub New(repository As IUseRequestsRepository, setVoteForUseRequest As Action(Of Integer, Models.UseRequests.UseRequestPost), Optional services As IServicesFactory = Nothing)
            _repository = ArgumentNull(repository, Nothing, ".ctor")
            _setVoteForUseRequest = setVoteForUseRequest
            SetServices(services)
        End Sub

        Public Event PostsChanged(sender As Object, e As EventArgs)

        Private Sub OnPostsChanged()
            RaiseEvent PostsChanged(Me, New EventArgs())
        End Sub

        Private _posts As New ObservableCollection(Of Models.UseRequests.UseRequestPost)
        Public Property Posts As ObservableCollection(Of Models.UseRequests.UseRequestPost)
            Get
                Return _posts
            End Get
            Set(value As ObservableCollection(Of Models.UseRequests.UseRequestPost))
                ' Only replacing the whole collection raises these notifications. Adding or
                ' removing items in the current collection neither updates CanSendPost nor raises
                ' PostsChanged.
                If Not Equals(_posts, value) Then
                    _posts = value
                    OnPropertyChanged(NameOf(Posts))

                    OnPropertyChanged(NameOf(CanSendPost))

                    OnPostsChanged()
                End If
            End Set
        End Property

        Public Event SelectedPostChanged(sender As Object, post As Models.UseRequests.UseRequestPost)

        Private Sub OnSelectedPostChanged(post As Models.UseRequests.UseRequestPost)
            RaiseEvent SelectedPostChanged(Me, post)
        End Sub

        Private _selectedPost As Models.UseRequests.UseRequestPost
        Public Property SelectedPost As Models.UseRequests.UseRequestPost
            Get
                Return _selectedPost
            End Get
            Set(value As Models.UseRequests.UseRequestPost)
                If Not Equals(_selectedPost, value) Then
                    _selectedPost = value
                    OnPropertyChanged(NameOf(SelectedPost))

                    OnSelectedPostChanged(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' True once the current collection holds at least one post; ClearConversations makes it
        ''' False.
        ''' </summary>
        Public ReadOnly Property CanSendPost As Boolean
            Get
                Return _posts IsNot Nothing AndAlso _posts.Any
            End Get
        End Property

        Private _postTitel As String
        Public Property PostTitel As String
            Get
                Return _postTitel
            End Get
            Set(value As String)
                If Not Equals(_postTitel, value) Then
                    _postTitel = value
                    OnPropertyChanged(NameOf(PostTitel))
                End If
            End Set
        End Property

        Private _postText As String
        Public Property PostText As String
            Get
                Return _postText
            End Get
            Set(value As String)
                If Not Equals(_postText, value) Then
                    _postText = value
                    OnPropertyChanged(NameOf(PostText))
                End If
            End Set
        End Property

        Private _voteTyp As RequestVote = RequestVote.None
        ''' <summary>
        ''' Exposed as Integer so the view can bind to numbers. The setter casts back to
        ''' RequestVote, so any integer, such as 5, is stored even if no member has that value.
        ''' </summary>
        Public Property VoteTyp As Integer
            Get
                Return _voteTyp
            End Get
            Set(value As Integer)
                If Not Equals(_voteTyp, value) Then
                    _voteTyp = CType(value, RequestVote)
                    OnPropertyChanged(NameOf(VoteTyp))
                End If
            End Set
        End Property

        Private _setVoteForUseRequest As Action(Of Integer, Models.UseRequests.UseRequestPost)
        Private _requestPostId As Guid?

        ''' <summary>
        ''' Maps the chosen vote to the kind of the comment post. Ok, Maybe and NotOk all become Ok,
        ''' None becomes Info, and the three request decisions become Zusage, Angenommen and
        ''' Abgelehnt. A value outside the enum falls through to Info.
        ''' </summary>
        Private Function GetPostKindFromVoteTyp() As HumanResourcesEnums.EinsatzAngebotPostTypen
            Select Case _voteTyp
                Case RequestVote.None
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Info
                Case RequestVote.Ok
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Ok
                Case RequestVote.Maybe
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Ok
                Case RequestVote.NotOk
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Ok
                Case RequestVote.CommitRequest
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Zusage
                Case RequestVote.CheckRequest
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Angenommen
                Case RequestVote.DenyRequest
                    Return HumanResourcesEnums.EinsatzAngebotPostTypen.Abgelehnt
            End Select
            Return HumanResourcesEnums.EinsatzAngebotPostTypen.Info
        End Function

        ''' <summary>
        ''' Sorted ascending by CreatedAt, so the oldest post comes first.
        ''' </summary>
        Private Function GetRequestConversation(requestPostId As Guid) As ObservableCollection(Of Models.UseRequests.UseRequestPost)
            Return New ObservableCollection(Of Models.UseRequests.UseRequestPost)(
                    _repository.GetRequestConversation(requestPostId).
                    OrderBy(Function(s) s.CreatedAt))
        End Function

        ''' <summary>
        ''' A new instance always differs from the current one, so the Posts, CanSendPost and
        ''' PostsChanged notifications fire. The stored request id is kept, so a later reload brings
        ''' back the same conversation.
        ''' </summary>
        Public Sub ClearConversations()
            Posts = New ObservableCollection(Of Models.UseRequests.UseRequestPost)()
        End Sub

        ''' <summary>
        ''' Request, Zusage and Abgelehnt posts go left and Ok posts go right. An Info post goes
        ''' right only when its receiver is the creator of the request post, for example a comment
        ''' sent with isLeaderVote False, whose ReceiverId is request.CreatorId. Anything else goes
        ''' left, including Nothing or a missing request post.
        ''' </summary>
        Public Function GetPostOrientation(post As Models.UseRequests.UseRequestPost) As PostOrientation
            If post Is Nothing Then
                Return PostOrientation.FromLeft
            End If
            If post.Kind = HumanResourcesEnums.EinsatzAngebotPostTypen.Request OrElse
                    post.Kind = HumanResourcesEnums.EinsatzAngebotPostTypen.Zusage OrElse
                    post.Kind = HumanResourcesEnums.EinsatzAngebotPostTypen.Abgelehnt Then
                Return PostOrientation.FromLeft
            End If
            If post.Kind = HumanResourcesEnums.EinsatzAngebotPostTypen.Ok Then
                Return PostOrientation.FromRight
            End If
            If post.Kind = HumanResourcesEnums.EinsatzAngebotPostTypen.Info Then
                Dim request = GetRequestPost()
                If request Is Nothing Then
                    Return PostOrientation.FromLeft
                End If
                If post.ReceiverId = request.CreatorId Then
                    Return PostOrientation.FromRight
                End If
            End If
            Return PostOrientation.FromLeft
        End Function

        ''' <summary>
        ''' First post of kind Request in the loaded conversation, or Nothing when there is none.
        ''' </summary>
        Private Function GetRequestPost() As Models.UseRequests.UseRequestPost
            Return _posts.FirstOrDefault(Function(s) s.Kind = HumanResourcesEnums.EinsatzAngebotPostTypen.Request)
        End Function


        Public Async Function SendPostAndVote(isLeaderVote As Boolean) As Task

            Dim loggedEmployment = GetUserEmploymentData()
            Dim request = GetRequestPost()
            ' Nothing is sent without a logged employment and a loaded request post.
            If loggedEmployment Is Nothing OrElse
                    request Is Nothing OrElse
                    Not CanSendPost Then

                Return
            End If

            Dim conversationPost As Models.UseRequests.UseRequestPost = Nothing
            ' A post is built only when title or text holds non-blank text; otherwise
            ' conversationPost stays Nothing.
            If Not String.IsNullOrWhiteSpace(_postTitel) OrElse
                    Not String.IsNullOrWhiteSpace(_postText) Then

                ' A leader vote is addressed to request.ReceiverId; otherwise the post goes to
                ' request.CreatorId.
                conversationPost = New Models.UseRequests.UseRequestPost() With {
                    .CreatedAt = Date.Now,
                    .CreatorId = loggedEmployment.EmploymentUID,
                    .CreatorIcon = loggedEmployment.EmployeeFoto,
                    .Id = Guid.NewGuid(),
                    .Kind = GetPostKindFromVoteTyp(),
                    .ReceiverId = If(isLeaderVote, request.ReceiverId, request.CreatorId),
                    .Titel = _postTitel,
                    .Text = _postText
                }
            End If

            ' Only a comment without a vote goes straight to the repository under the request id.
            ' Every other case goes to the callback with the numeric vote, such as 21 for
            ' CommitRequest, and the post, which is Nothing when title and text are blank.
            If _voteTyp = RequestVote.None AndAlso
                    conversationPost IsNot Nothing Then

                ' case comment without any vote 
                _repository.AddConversationUseRequestPost(request.Id, conversationPost)
            Else
                '' case vote with optional comment 
                If _setVoteForUseRequest Is Nothing Then
                    ' Returning here leaves title and text as entered and skips both the reload
                    ' and OnSaveChanges.
                    Return
                End If
                Dim Vote As EmploymentUseRequestVote = CType(_voteTyp, EmploymentUseRequestVote)
                _setVoteForUseRequest.Invoke(Vote, conversationPost)

            End If
            'reload conversation !!

            PostTitel = Nothing
            PostText = Nothing

            ' The reload shows the new post or vote as the repository stored it. OnSaveChanges
            ' runs only after the reload has finished.
            Await ReloadRequestConversationAsync()
            OnSaveChanges()

        End Function

        Public Async Function ReloadRequestConversationAsync() As Task
            ' Without an earlier LoadRequestConversationAsync there is no id, and nothing happens.
            If _requestPostId.HasValue Then
                Await LoadRequestConversationAsync(_requestPostId.Value)
            End If
        End Function

        Public Async Function LoadRequestConversationAsync(requestPostId As Guid) As Task
            Try
                ' The busy counter goes up here and down in Finally, so it stays balanced even
                ' when loading fails.
                BusyOperations += 1
                ' Stored before the fetch, so a reload targets this request even if this load
                ' fails.
                _requestPostId = requestPostId

                ' The repository query runs on a separate task. Posts is replaced only after that
                ' task completes, and a failure keeps the previous collection.
                Posts = Await Task.Factory.StartNew(
                    Function()
                        Return GetRequestConversation(requestPostId)
                    End Function)

            Catch ex As Exception
                ' Errors go to HandleException with the ErrorLoadingPosts selector instead of
                ' being rethrown.
                HandleException(ex, Function(s) s.ErrorLoadingPosts)
            Finally
                BusyOperations -= 1
            End Try

        End Function

    End Class

End Namespace
