Imports System.Collections.ObjectModel
Imports ViewModels.Services

''' <summary>
''' Base of the lists of what is linked to a meeting, an event or another link (documents, tree
''' lists, service trips): Items is replaced by each load; a failed load keeps the old items and
''' reports the error.
''' </summary>
Public MustInherit Class LinkedItemsViewModel(Of TItem)
  Inherits AutoSaveViewModelBase

  Private _items As New ObservableCollection(Of TItem)
  Public Property Items As ObservableCollection(Of TItem)
    Get
      Return _items
    End Get
    Private Set(value As ObservableCollection(Of TItem))
      _items = value
      OnPropertyChanged()
      OnItemsChanged()
    End Set
  End Property

  ''' <summary>
  ''' Called after each load replaced Items.
  ''' </summary>
  Protected Overridable Sub OnItemsChanged()
  End Sub

  Protected Async Function LoadItemsAsync(getItems As Func(Of IEnumerable(Of TItem)), getMessage As Func(Of IViewModelStringsService, String)) As Task
    Try
      BusyOperations += 1
      Items = New ObservableCollection(Of TItem)(Await Task.Run(Function() getItems().ToList()))
    Catch ex As Exception
      HandleException(ex, getMessage)
    Finally
      BusyOperations -= 1
    End Try
  End Function

End Class
