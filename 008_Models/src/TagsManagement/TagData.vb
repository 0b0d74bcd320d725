' A tag model built on NotifierObject. ParentUID and Name call the inherited OnPropertyChanged
' only when the assigned value differs from the stored one. TagUID, Color and IsSelected are
' auto-properties and raise nothing when set.
Namespace TagsManagement
<Obsolete("This model is only used by the old task-dialog.Use the new Model: 'Models.TaskManagement.Tags.Tag' instead.")>
Public Class TagData
    Inherits NotifierObject


    Public Property TagUID As Guid

    Public Property ParentUID As Guid
        Set(value As Guid)


            If value <> _parentUID Then
                _parentUID = value
                OnPropertyChanged("ParentUID")
            End If


        End Set
        Get
            Return _parentUID

        End Get
    End Property
    Private _parentUID As Guid

    Public Property Name As String
        Set(value As String)


            ' String.Equals compares ordinally and treats two nulls as equal, so assigning Nothing
            ' over Nothing raises no notification.
            If Not String.Equals(_name, value) Then
                _name = value
                OnPropertyChanged("Name")
            End If


        End Set
        Get
            Return _name

        End Get
    End Property

    Private _name As String

    Public Property Color As Integer

    Public Property IsSelected As Boolean


    Public Sub New()

    End Sub
End Class
End Namespace
