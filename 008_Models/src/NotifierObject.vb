' Base class for objects that report property changes through INotifyPropertyChanged. Subclass
' setters call OnPropertyChanged, and the shared helpers attach or detach one handler across a
' whole collection.
Imports System.Runtime.CompilerServices
Imports System.ComponentModel

Public Class NotifierObject
    Implements INotifyPropertyChanged

    Public Shared Sub AddListeners(items As IEnumerable(Of INotifyPropertyChanged), handler As PropertyChangedEventHandler)
        If items IsNot Nothing Then
            For Each item In items
                If item IsNot Nothing Then
                    AddHandler item.PropertyChanged, handler
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Detaching needs the same handler that was attached; a Nothing collection or Nothing items
    ''' are skipped.
    ''' </summary>
    Public Shared Sub RemoveListeners(items As IEnumerable(Of INotifyPropertyChanged), handler As PropertyChangedEventHandler)
        If items IsNot Nothing Then
            For Each item In items
                If item IsNot Nothing Then
                    RemoveHandler item.PropertyChanged, handler
                End If
            Next
        End If
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Re-raises a child's event with the child as sender, so it can be given to AddListeners to
    ''' pass child changes upward.
    ''' </summary>
    Protected Sub HandlePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    ''' <summary>
    ''' CallerMemberName supplies the calling property's name when no argument is passed.
    ''' </summary>
    Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
