' Wraps a post with the viewing user's employment id to answer display questions: whether the user
' wrote it, whether it predates today, and whether a read mark should show. Create and the copying
' constructor pass an existing post's fields into the base constructor alongside that id.
Imports Models.Posts

Namespace Posts
  Public Class ConversationPost
    Inherits Post

    Private ReadOnly _UserEmploymentId As Guid
    ''' <summary>
    ''' Leaves UserEmploymentId as Guid.Empty.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(userEmploymentId As Guid)
      _UserEmploymentId = userEmploymentId
    End Sub
    Public Sub New(post As Post, userEmploymentId As Guid)
      MyBase.New(post.Id, post.RootId, post.ParentId, post.LinkType, post.CreatorId, post.CreatorName, post.CreatorColor, post.CreatorIcon, post.CreatedAt, post.ReceiverId, post.ReceiverName, post.Titel, post.Text, post.Receivers)
      _UserEmploymentId = userEmploymentId
    End Sub
    Public Shared Function Create(post As Models.Posts.Post, userEmploymentId As Guid) As ConversationPost
      Return New ConversationPost(post, userEmploymentId)
    End Function

    Public ReadOnly Property UserEmploymentId As Guid
      Get
        Return _UserEmploymentId
      End Get
    End Property
    Public ReadOnly Property IsUserPost As Boolean
      Get
        Return UserEmploymentId = MyBase.CreatorId
      End Get
    End Property
    Public ReadOnly Property IsPostNotFromToday As Boolean
      Get
        ' Compares calendar dates against Date.Today, ignoring the time of day.
        Return Not MyBase.CreatedAt.Date = Date.Today.Date
      End Get
    End Property
    Public ReadOnly Property ShowReadmark As Boolean
      Get
        ' Read marks show only on the user's own posts that have receivers.
        Return MyBase.HasReceivers AndAlso IsUserPost
      End Get
    End Property
  End Class
End Namespace
