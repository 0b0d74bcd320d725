' Extends the WinForms Binding so a control re-reads its bound value only when the source raises
' PropertyChanged for the exact bound field. Every constructor subscribes the binding to the
' source's PropertyChanged, and the handler unsubscribes once the control is gone. Bind is the
' entry point, and it adds such a binding only if an equal one is not already present.
Imports System.ComponentModel
Imports System.Linq

Public Class PropertyBinding
    Inherits System.Windows.Forms.Binding

    Public Shared Sub Bind(ByVal control As Windows.Forms.Control, ByVal propertyName As String, ByVal dataSource As INotifyPropertyChanged, ByVal dataMember As String)
        ' A binding counts as already present when the property name, the data member and the
        ' source's ToString text all match; a control that is not visible gets no binding at all.
        If (control.DataBindings.Count = 0 OrElse (Not control.DataBindings.Cast(Of Windows.Forms.Binding).Where(Function(b) b.PropertyName = propertyName AndAlso b.BindingMemberInfo.BindingMember = dataMember AndAlso b.DataSource.ToString = dataSource.ToString).Any)) And control.Visible Then
            control.DataBindings.Add(New PropertyBinding(propertyName, dataSource, dataMember, True, Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        End If

    End Sub

    Public Sub New(ByVal propertyName As String, ByVal dataSource As INotifyPropertyChanged, ByVal dataMember As String)

        MyBase.New(propertyName, dataSource, dataMember)
        AddHandler dataSource.PropertyChanged, AddressOf OnPropertyChanged

    End Sub

    Public Sub New(ByVal propertyName As String, ByVal dataSource As INotifyPropertyChanged, ByVal dataMember As String, ByVal formatting As Boolean, ByVal updateSource As System.Windows.Forms.DataSourceUpdateMode)

        MyBase.New(propertyName, dataSource, dataMember, formatting, updateSource)
        AddHandler dataSource.PropertyChanged, AddressOf OnPropertyChanged

    End Sub

    Public Sub New(ByVal propertyName As String, ByVal dataSource As INotifyPropertyChanged, ByVal dataMember As String, ByVal formatting As Boolean, ByVal updateSource As System.Windows.Forms.DataSourceUpdateMode, ByVal formatString As String)

        MyBase.New(propertyName, dataSource, dataMember, formatting, updateSource)
        MyBase.FormattingEnabled = True
        MyBase.FormatString = formatString
        AddHandler dataSource.PropertyChanged, AddressOf OnPropertyChanged

    End Sub

    Private Sub OnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

        ' Turns off the base class's automatic control refresh, so only the check below decides
        ' when ReadValue runs.
        Me.ControlUpdateMode = Windows.Forms.ControlUpdateMode.Never
        ' An event with a null or empty property name, which signals that all properties changed,
        ' never matches the field and so triggers no read.
        If String.Equals(e.PropertyName, Me.BindingMemberInfo.BindingField) AndAlso
            Me.Control IsNot Nothing AndAlso
        Not Me.Control.Disposing AndAlso
        Not Me.Control.IsDisposed Then
            Me.ReadValue()
        ElseIf Me.Control Is Nothing OrElse Me.Control.IsDisposed Then
            If Not Me.DataSource Is Nothing Then
                RemoveHandler DirectCast(Me.DataSource, INotifyPropertyChanged).PropertyChanged, AddressOf OnPropertyChanged
            End If
        End If

    End Sub

End Class
