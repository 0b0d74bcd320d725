' Exposes the simple list item repository through one read-only property.
Namespace SimpleList

    Public Interface ISimpleListItemDataComponent

        ReadOnly Property SimpleListItems As ISimpleListItemRepository

    End Interface

End Namespace
