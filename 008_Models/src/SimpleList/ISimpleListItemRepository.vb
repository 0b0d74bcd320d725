' Contract for simple list items with its own change tracking and SaveChanges. Items are read
' either through a generic IQuery, returned as IEnumerable, or by a link type and a linked id,
' returned as IList.
Imports HumanResourcesEnums

Namespace SimpleList

    Public Interface ISimpleListItemRepository

        Sub Add(ByVal item As SimpleListItem)
        Sub Delete(ByVal item As SimpleListItem)
        Sub MarkAsChanged(ByVal item As SimpleListItem)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetItems(ByVal query As Repositories.IQuery(Of SimpleListItem)) As IEnumerable(Of SimpleListItem)
        Function GetItems(ByVal linkTyp As SimpleListItemLinkTypen, ByVal linkId As Guid) As IList(Of SimpleListItem)

    End Interface

End Namespace
