Imports System.Reflection

''' <summary>
''' Base of the view models that save on every change. A view model passes a save upward to the
''' listeners registered with AddListener (its parent view model, or the view it is bound to);
''' without a listener nothing saves automatically and the caller saves by button.
''' </summary>
Public MustInherit Class AutoSaveViewModelBase
  Inherits ViewModelBase
  Implements IAutoSaveListener, IDisposable

  Private ReadOnly _listeners As New List(Of IAutoSaveListener)

  ''' <summary>
  ''' True once a listener is registered, that is when the view model is bound to a view or a parent.
  ''' </summary>
  Public ReadOnly Property UseAutoSave As Boolean
    Get
      Return _listeners.Count > 0
    End Get
  End Property

  Public Sub AddListener(listener As IAutoSaveListener)
    If listener IsNot Nothing AndAlso Not _listeners.Contains(listener) Then _listeners.Add(listener)
  End Sub

  ''' <summary>
  ''' Registers this view model as listener of every sub view model property marked UseForAutoSaving.
  ''' </summary>
  Protected Sub AddListeners()
    For Each prop In Me.GetType().GetProperties().Where(Function(p) p.IsDefined(GetType(UseForAutoSavingAttribute), True))
      TryCast(prop.GetValue(Me), AutoSaveViewModelBase)?.AddListener(Me)
    Next
  End Sub

  ''' <summary>
  ''' Asks every registered listener to save the pending changes.
  ''' </summary>
  Protected Sub OnSaveChanges()
    For Each listener In _listeners.ToList()
      listener.SaveChanges()
    Next
  End Sub

  ''' <summary>
  ''' Called by a sub view model that has changes; the save is passed on upward.
  ''' </summary>
  Public Overridable Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
    OnSaveChanges()
  End Sub

  ''' <summary>
  ''' Drops the listeners, so no save is passed on any more; derived view models detach their own
  ''' handlers after calling this.
  ''' </summary>
  Public Overridable Sub Dispose() Implements IDisposable.Dispose
    _listeners.Clear()
  End Sub

End Class

''' <summary>
''' Marks a sub view model property whose saves the owning AutoSaveViewModelBase takes on (AddListeners).
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class UseForAutoSavingAttribute
  Inherits Attribute
End Class
