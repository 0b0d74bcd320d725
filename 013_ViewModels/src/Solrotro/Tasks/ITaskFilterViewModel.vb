' Declares a task filter source that exposes the active BoardTask predicate, item ids, tab link
' counts and the selected content, and raises events when these change.
Imports Models.Common
Imports Models.Solrotro.Tasks

Namespace Solrotro.Tasks
    Public Interface ITaskFilterViewModel
        Event FocusedContentChanged(sender As Object, contentId As Guid)
        ''' <summary>
        ''' The event carries only the sender, so listeners must call GetActiveFilter to read the
        ''' new predicate.
        ''' </summary>
        Event FilterChanged(sender As Object)

        Function GetActiveFilter() As Func(Of BoardTask, Boolean)
        Function GetItemIds() As IEnumerable(Of Guid)

        Event LinkChanged(sender As Object, linkId As Guid)
        ReadOnly Property AvailableTabLinks As Dictionary(Of TaskBoardTabs, Integer)

        ReadOnly Property SelectedContentId As Guid?
        ''' <summary>
        ''' Takes a non-nullable Guid, so this method cannot reset SelectedContentId to Nothing.
        ''' </summary>
        Sub SetSelectedContent(id As Guid)

        Event HeaderTextChanged(sender As Object, text As String)
    End Interface
End Namespace
