' Wraps an optional ITypeContent and forwards reads and writes of the type id and icon to it. When
' nothing is wrapped, both read as Nothing and writes are ignored. A changed value is written
' through first and then announced as PropertyChanged with the property name.
Imports ExtensionMethods

Namespace Helpdesk.Tickets
Namespace LinkContents
''' <summary> Type bezogenen Daten </summary>
Public Class TypeContentData
    Inherits NotifierObject
    Implements ITypeContent

    Private contentBase As ITypeContent

    Public Sub New(contentBase As ITypeContent)
        Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
        Get
            Return contentBase IsNot Nothing
        End Get
    End Property

    Public Property TypeId As Guid? Implements ITypeContent.TypeId
        Get
            Return contentBase?.TypeId
        End Get
        Set(value As Guid?)
            ' This is skipped when nothing is wrapped; an equal id, including Nothing against
            ' Nothing, raises no notification.
            If BaseSet AndAlso
                Not Equals(contentBase.TypeId, value) Then

                contentBase.TypeId = value
                OnPropertyChanged("TypeId")
            End If
        End Set
    End Property

    Public Property TypeIcon As Byte() Implements ITypeContent.TypeIcon
        Get
            Return contentBase?.TypeIcon
        End Get
        Set(value As Byte())
            ' Icons are compared by reference, so a new array with the same bytes still notifies.
            If BaseSet AndAlso
                Not Equals(contentBase.TypeIcon, value) Then

                contentBase.TypeIcon = value
                OnPropertyChanged("TypeIcon")
            End If
        End Set
    End Property
End Class
End Namespace
End Namespace
