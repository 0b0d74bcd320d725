Imports System.ComponentModel

''' <summary>
''' Wraps an object with a check state, for lists where the user ticks items.
''' </summary>
Public Class Selectable(Of T)
  Implements INotifyPropertyChanged

  ''' <summary>
  ''' Raised only for IsSelected. SelectableObject and SelectableObjectId are auto-properties and
  ''' raise nothing.
  ''' </summary>
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  ''' <summary>
  ''' Visual Basic generates the IsSelectedChangedEventHandler delegate from this declaration, and
  ''' the two shared helpers take that delegate.
  ''' </summary>
  Public Event IsSelectedChanged(sender As Selectable(Of T))

  Public Property SelectableObject As T
  ''' <summary>
  ''' Neither constructor sets it. It is independent of SelectableObject.
  ''' </summary>
  Public Property SelectableObjectId As Guid?

  Public Sub New()
  End Sub

  Public Sub New(selectableObject As T)
    Me.SelectableObject = selectableObject
  End Sub

  Private _isSelected As Boolean
  Public Property IsSelected As Boolean
    Get
      Return _isSelected
    End Get
    Set(value As Boolean)
      ' Only a real change raises events. PropertyChanged goes first, then IsSelectedChanged.
      If _isSelected <> value Then
        _isSelected = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsSelected)))
        RaiseEvent IsSelectedChanged(Me)
      End If
    End Set
  End Property

  Public Shared Sub AddChangedListeners(items As IEnumerable(Of Selectable(Of T)), handler As IsSelectedChangedEventHandler)
    ' Nothing is treated as no items. Adding the same handler twice makes it run twice.
    For Each item In If(items, {})
      AddHandler item.IsSelectedChanged, handler
    Next
  End Sub

  Public Shared Sub RemoveChangedListeners(items As IEnumerable(Of Selectable(Of T)), handler As IsSelectedChangedEventHandler)
    ' Only the same delegate instance that was added is removed.
    For Each item In If(items, {})
      RemoveHandler item.IsSelectedChanged, handler
    Next
  End Sub

End Class
