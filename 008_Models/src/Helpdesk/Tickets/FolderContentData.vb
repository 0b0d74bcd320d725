' Wraps an optional IFolderContent and forwards reads and writes of the folder id and short name
' to it. When nothing is wrapped, reads give Guid.Empty or Nothing, and writes are dropped. A
' write that changes the value is stored on the wrapped object first, and only then raised as
' PropertyChanged with the property name.
Imports ExtensionMethods

Namespace Helpdesk.Tickets
Namespace LinkContents
''' <summary> Folder bezogenen Daten </summary>
Public Class FolderContentData
    Inherits NotifierObject
    Implements IFolderContent

    Private contentBase As IFolderContent

    Public Sub New(contentBase As IFolderContent)
        Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
        Get
            Return contentBase IsNot Nothing
        End Get
    End Property

    Public Property FolderId As Guid Implements IFolderContent.FolderId
        Get
            ' When nothing is wrapped, the id reads as Guid.Empty rather than a nullable Nothing.
            Return If(contentBase?.FolderId, Guid.Empty)
        End Get
        Set(value As Guid)
            ' This is skipped when nothing is wrapped; an equal value also raises no notification.
            If BaseSet AndAlso
                Not Equals(contentBase.FolderId, value) Then

                contentBase.FolderId = value
                OnPropertyChanged("FolderId")
            End If
        End Set
    End Property

    Public Property FolderShortname As String Implements IFolderContent.FolderShortname
        Get
            Return contentBase?.FolderShortname
        End Get
        Set(value As String)
            If BaseSet AndAlso
                Not Equals(contentBase.FolderShortname, value) Then

                contentBase.FolderShortname = value
                OnPropertyChanged("FolderShortname")
            End If
        End Set
    End Property
End Class
End Namespace
End Namespace
