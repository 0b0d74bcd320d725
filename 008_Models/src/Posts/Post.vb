' Holds one post with its identity, its position under a root and optional parent post, the
' creator's display data, an optional single receiver, the title and text, and a list of receiver
' employments; the full constructor assigns every value exactly as passed.
Namespace Posts
Public Class Post
    Property Id As Guid
    Property RootId As Guid
    Property ParentId As Guid?
    Property LinkType As PostLinkType
    Property CreatorId As Guid
    Property CreatorName As String
    Property CreatorColor As Integer
    Property CreatorIcon As Byte()
    Property CreatedAt As DateTime
    Property ReceiverId As Guid?
    Property ReceiverName As String
    Property Titel As String
    Property Text As String
    ''' <summary>
    ''' Starts as an empty list, so an instance built with the parameterless constructor never has
    ''' Nothing here; the full constructor replaces it with the passed list itself, which may be
    ''' Nothing.
    ''' </summary>
    Property Receivers As New List(Of ReceiverEmployment)

    Public Sub New()

    End Sub

    Public Sub New(id As Guid, rootId As Guid, parentId As Guid?, linkTyp As PostLinkType, creatorId As Guid, creatorName As String, creatorColor As Integer, creatorIcon As Byte(), createdAt As Date, receiverId As Guid?, receiverName As String, titel As String, text As String, receivers As List(Of ReceiverEmployment))
        Me.Id = id
        Me.RootId = rootId
        Me.ParentId = parentId
        Me.LinkType = linkTyp
        Me.CreatorId = creatorId
        Me.CreatorName = creatorName
        Me.CreatorColor = creatorColor
        Me.CreatorIcon = creatorIcon
        Me.CreatedAt = createdAt
        Me.ReceiverId = receiverId
        Me.ReceiverName = receiverName
        Me.Titel = titel
        Me.Text = text
        Me.Receivers = receivers
    End Sub

    ReadOnly Property HasReceivers As Boolean
        Get
            ' The Nothing check comes first because the full constructor can leave Receivers as
            ' Nothing, and an empty list also counts as having no receivers.
            Return Receivers IsNot Nothing AndAlso Receivers.Count > 0
        End Get
    End Property
End Class
End Namespace
