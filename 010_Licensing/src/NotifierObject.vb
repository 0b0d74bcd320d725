Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' A minimal INotifyPropertyChanged base. PropertyBinding listens to this event to refresh its
''' controls.
''' </summary>
Public Class NotifierObject

    Implements INotifyPropertyChanged

    ''' <summary>PropertyChanged Event. Any property binded to
    ''' the GUI MUST register to this event. Otherwise the change
    ''' back from the GUI is never read.</summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>Fire Event PropertyChanged</summary>
    ''' <param name="propertyName">the name (without "me.") of the property</param>
    Protected Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        ' CallerMemberName fills in the calling property's name, so setters can call this without
        ' arguments.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

End Class
