' Describes one post link that can be selected, identified by type, id and name, and notifies
' listeners when its selection state changes.
Namespace Posts
Public Class SelectablePostLink
    Property LinkType As PostLinkType
    Property LinkId As Guid
    Property Name As String

    Public Event IsSelectedChanged()
    Private _isSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            ' Raises the event only on a real change, so assigning the current value again stays
            ' silent.
            If (_isSelected <> value) Then
                _isSelected = value
                RaiseEvent IsSelectedChanged()
            End If
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(linkType As PostLinkType, linkId As Guid, name As String, isSelected As Boolean)
        Me.LinkType = linkType
        Me.LinkId = linkId
        Me.Name = name
        ' Writes the backing field directly, so the initial selection raises no IsSelectedChanged
        ' event.
        Me._isSelected = isSelected
    End Sub
End Class
End Namespace
