' Wraps an optional IStateContent and forwards reads and writes of the state id, color and icon to
' it. When nothing is wrapped, the id and icon read as Nothing, the color reads as -1, and writes
' are dropped. A write that changes the value is stored on the wrapped object first, and then
' raised as PropertyChanged with the property name.
Imports ExtensionMethods

Namespace Helpdesk.Tickets
Namespace LinkContents
''' <summary> State bezogenen Daten </summary>
Public Class StateContentData
    Inherits NotifierObject
    Implements IStateContent

    Private contentBase As IStateContent

    Public Sub New(contentBase As IStateContent)
        Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
        Get
            Return contentBase IsNot Nothing
        End Get
    End Property

    Public Property StateId As Guid? Implements IStateContent.StateId
        Get
            Return contentBase?.StateId
        End Get
        Set(value As Guid?)
            ' Comparing the boxed nullables means that Nothing against Nothing counts as equal and
            ' raises no notification.
            If BaseSet AndAlso
                Not Equals(contentBase.StateId, value) Then

                contentBase.StateId = value
                OnPropertyChanged("StateId")
            End If
        End Set
    End Property

    Public Property StateColor As Integer Implements IStateContent.StateColor
        Get
            ' The fallback -1 keeps the color distinct from 0 when no state content is wrapped.
            Return If(contentBase?.StateColor, -1)
        End Get
        Set(value As Integer)
            If BaseSet AndAlso
                contentBase.StateColor <> value Then

                contentBase.StateColor = value
                OnPropertyChanged("StateColor")
            End If
        End Set
    End Property

    Public Property StateIcon As Byte() Implements IStateContent.StateIcon
        Get
            Return contentBase?.StateIcon
        End Get
        Set(value As Byte())
            ' Equals compares byte arrays by reference, so assigning a new array with identical
            ' bytes still counts as a change and notifies.
            If BaseSet AndAlso
                Not Equals(contentBase.StateIcon, value) Then

                contentBase.StateIcon = value
                OnPropertyChanged("StateIcon")
            End If
        End Set
    End Property
End Class
End Namespace
End Namespace
