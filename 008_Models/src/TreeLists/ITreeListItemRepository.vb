' Tree-list items are read by one or several list ids, edited via Add, Delete and MarkAsChanged,
' and handled with ClearChanges and SaveChanges.
Namespace TreeLists
Public Interface ITreeListItemRepository
    Sub Add(ByVal item As TreeListItem)

    Sub Delete(ByVal item As TreeListItem)


    Sub MarkAsChanged(ByVal item As TreeListItem)

    Sub ClearChanges()

    Sub SaveChanges()

    Function GetListItems(ByVal listId As Guid) As IEnumerable(Of TreeListItem)

    Function GetListsItems(ByVal listIds As IEnumerable(Of Guid)) As IEnumerable(Of TreeListItem)

End Interface
End Namespace
