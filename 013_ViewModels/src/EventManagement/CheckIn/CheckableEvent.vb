' Wraps an event with a selection flag that raises IsSelectedChanged only when the flag actually
' changes. Create builds one from an existing event by calling UpdateFrom, copying EventUID as
' well, and starts it selected.
Imports ExtensionMethods
Imports Models.Events

Namespace EventManagement.CheckIn
Public Class CheckableEvent
    Inherits [Event]

    Public Event IsSelectedChanged(sender As Object, e As EventArgs)

    Public Sub OnIsSelectedChanged()
        RaiseEvent IsSelectedChanged(Me, New EventArgs())
    End Sub

    Public Shared Function Create([base] As [Event]) As CheckableEvent
        Dim e As New CheckableEvent
        e.UpdateFrom([base])
        e.EventUID = [base].EventUID
        ' Because the field starts False, this raises IsSelectedChanged, though no handler can be
        ' attached yet.
        e.IsSelected = True
        Return e
    End Function

    Private _isSelected As Boolean


    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            If _isSelected <> value Then
                _isSelected = value
                OnIsSelectedChanged()
            End If
        End Set
    End Property


End Class
End Namespace
