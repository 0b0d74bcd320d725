' Exposes a tree-list item repository to components that need item access.
Namespace TreeLists
Public Interface ITreeListItemDataComponent
    ReadOnly Property TreeListItems As ITreeListItemRepository
End Interface
End Namespace
