' Wraps objects in Selectable entries inside an observable collection and forwards each entry's
' selection change to collection-level events and an optional callback. Constructors and Add
' attach ItemSelectedChanged to entries. Clear, Remove and Dispose detach it. SelectAll detaches
' every handler before a bulk change, so listeners get one Reset notification instead of one event
' per entry. Query methods read the current IsSelected flags lazily, and GetItemsString turns them
' into a comma-joined display text.
Option Infer On
Option Explicit On
Option Strict On
Imports System.Collections.ObjectModel
Imports System.Text

Partial Public Class SelectableCollection(Of TType)
    Inherits ObservableCollection(Of Selectable(Of TType))
    Implements IDisposable
    ''' <summary>
    ''' Optional callback run after both events in ItemSelectedChanged; only the two constructors
    ''' that take an Action set it.
    ''' </summary>
    Private _isSelectedChangedAction As Action(Of Selectable(Of TType))
    Public Event ListCheckedChanged(sender As Object)

    Public Sub New()
    End Sub

    Public Sub New(list As List(Of Selectable(Of TType)))
        MyBase.New(list)
        ' Runs after MyBase.New because the base constructor is what copies the entries into
        ' Items.
        AddAllHandlers()
    End Sub
    Public Sub New(collection As IEnumerable(Of Selectable(Of TType)))
        MyBase.New(collection)
        AddAllHandlers()
    End Sub
    Public Sub New(collection As IEnumerable(Of Selectable(Of TType)), isSelectedChanged As Action(Of Selectable(Of TType)))
        ' Chaining copies the entries and attaches handlers first; the callback is stored
        ' afterwards.
        Me.New(collection)
        Me._isSelectedChangedAction = isSelectedChanged
    End Sub
    ''' <summary>
    ''' Wraps each object; isSelected gives its first check state, and Nothing leaves all unticked.
    ''' </summary>
    Public Sub New(collection As IEnumerable(Of TType), isSelected As Func(Of TType, Boolean))
        Me.New(collection.Select(Function(x) New Selectable(Of TType) With {.SelectableObject = x, .IsSelected = isSelected IsNot Nothing AndAlso isSelected(x)}))
    End Sub
    Public Sub New(collection As IEnumerable(Of TType), isSelectedChanged As Action(Of Selectable(Of TType)))
        ' The cast selects the predicate overload instead of this Action overload, so every entry
        ' starts unticked.
        Me.New(collection, CType(Nothing, Func(Of TType, Boolean)))
        Me._isSelectedChangedAction = isSelectedChanged
    End Sub
    Public Sub AddSelectedItemsChangedHandler(handler As SelectionChangedEventHandler)
        ' SelectionChangedEventHandler is the delegate type VB generates for the SelectionChanged
        ' event declared below.
        AddHandler SelectionChanged, handler
    End Sub
    Public Sub RemoveSelectedItemsChangedHandler(handler As SelectionChangedEventHandler)
        RemoveHandler SelectionChanged, handler
    End Sub
    Private Sub AddAllHandlers()
        For Each item As Selectable(Of TType) In Items()
            AddHandler item.IsSelectedChanged, AddressOf ItemSelectedChanged
        Next
    End Sub
    Private Sub RemoveAllHandlers()
        For Each item As Selectable(Of TType) In Items()
            RemoveHandler item.IsSelectedChanged, AddressOf ItemSelectedChanged
        Next
    End Sub
    Public Sub SelectAll(value As Boolean)
        ' Handlers stay detached during the loop so entry changes do not each raise
        ' IsSelectedChanged, SelectionChanged and the callback; one Reset notification follows
        ' instead.
        RemoveAllHandlers()
        For Each item As Selectable(Of TType) In Items
            item.IsSelected = value
        Next
        AddAllHandlers()
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Items"))
        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
        ' The sender is the first entry, or Nothing when the collection is empty; SelectionChanged
        ' and the callback are not raised here.
        RaiseEvent IsSelectedChanged(Items.FirstOrDefault)
    End Sub

    Public Sub SelectAll(selectFunction As Func(Of TType, Boolean))
        RemoveAllHandlers()
        For Each item As Selectable(Of TType) In Items
            ' selectFunction must not be Nothing; it decides each entry from its wrapped object.
            item.IsSelected = selectFunction.Invoke(item.SelectableObject)
        Next
        AddAllHandlers()
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Items"))
        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
        RaiseEvent IsSelectedChanged(Items.FirstOrDefault)
        ' Unlike the Boolean overload, this one also raises ListCheckedChanged.
        RaiseEvent ListCheckedChanged(Me)
    End Sub

    Public Overloads Sub Add(item As Selectable(Of TType))
        ' Nothing is ignored; an entry's changes are forwarded only if it came through this method
        ' or a constructor, since the base Insert and indexer attach no handler.
        If item IsNot Nothing Then
            AddHandler item.IsSelectedChanged, AddressOf ItemSelectedChanged
            MyBase.Add(item)
        End If
    End Sub
    Public Overloads Sub Remove(item As Selectable(Of TType))
        If item IsNot Nothing Then
            RemoveHandler item.IsSelectedChanged, AddressOf ItemSelectedChanged
            MyBase.Remove(item)
        End If
    End Sub
    Public Overloads Sub Clear()
        ' Detaching must come first, because once cleared the entries can no longer be reached
        ' through Items.
        RemoveAllHandlers()
        MyBase.Clear()
    End Sub
    Public Function GetSelectedItems() As IEnumerable(Of TType)
        ' Deferred query: each enumeration re-reads the current flags.
        Return (From x In Items Where x.IsSelected).Select(Function(x) x.SelectableObject)
    End Function
    Public Function GetSelectedItemIds() As IEnumerable(Of Guid?)
        Return (From x In Items Where x.IsSelected).Select(Function(x) x.SelectableObjectId)
    End Function
    Public Function GetSelectedItems(predicate As Func(Of Selectable(Of TType), Boolean)) As IEnumerable(Of TType)
        ' The predicate filters entries before the IsSelected test; both must hold.
        Return (From x In Items.Where(predicate) Where x.IsSelected).Select(Function(x) x.SelectableObject)
    End Function
    Public Shadows Event SelectionChanged(sender As Object, e As Selectable(Of TType))
    Public Shadows Event IsSelectedChanged(sender As Selectable(Of TType))
    Private Sub ItemSelectedChanged(sender As Selectable(Of TType))
        ' A Nothing sender is dropped; otherwise the two events fire in this order, then the
        ' callback.
        If sender IsNot Nothing Then
            RaiseEvent IsSelectedChanged(sender)
            RaiseEvent SelectionChanged(Me, sender)
            Me._isSelectedChangedAction?.Invoke(sender)
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string for a blank nameMember, noneName when nothing is selected (also for
    ''' an empty collection), allName when every entry is selected, otherwise the chosen names
    ''' joined by commas without spaces.
    ''' </summary>
    Public Function GetItemsString(nameMember As String, Optional noneName As String = "Keine", Optional allName As String = "Alle") As String
        Dim returnString As String
        ' This is a deferred query, so Count and the loop re-run it against the current selection.
        Dim items As IEnumerable(Of TType) = Me.GetSelectedItems
        If String.IsNullOrWhiteSpace(nameMember) Then
            returnString = String.Empty
        ElseIf items Is Nothing OrElse items.Count = 0 Then
            returnString = noneName
        ElseIf items IsNot Nothing AndAlso items.Count = Me.Items.Count Then
            returnString = allName
        Else
            Dim stringBuilder As New StringBuilder
            Dim itemIndex As Integer = 0
            Dim itemCount As Integer = items.Count
            For Each item As TType In items
                stringBuilder.Append(GetObjectName(item, nameMember))
                itemIndex += 1
                ' Example: A and C selected gives itemCount 2; after A itemIndex is 1 < 2 so a
                ' comma follows, after C it is 2, giving "A,C".
                If itemIndex < itemCount Then stringBuilder.Append(",")
            Next
            returnString = stringBuilder.ToString
        End If
        Return returnString
    End Function
    Private Function GetObjectName(item As Object, nameMember As String) As String
        ' Looks up a public property by name on the runtime type; a missing property or a Nothing
        ' value yields Nothing, which appends no text though the comma still follows.
        Return item.GetType().GetProperty(nameMember)?.GetValue(item)?.ToString
    End Function
    Public Function AsObjectList() As SelectableCollection(Of Object)
        ' Me passes as IEnumerable(Of Object) through covariance, so each new entry wraps an
        ' existing Selectable entry itself, and all start unticked.
        Return New SelectableCollection(Of Object)(Me, CType(Nothing, Func(Of Object, Boolean)))
    End Function
    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls detach handlers only once; the entries themselves
        ' stay in the collection.
        If Not Me.disposedValue Then
            RemoveAllHandlers()
        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(disposing:=True)
    End Sub
End Class
