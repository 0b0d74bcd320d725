' Exposes a tree-list repository to components that need only list access.
Namespace TreeLists
Public Interface ITreeListDataComponent
    ReadOnly Property TreeLists As ITreeListRepository
End Interface
End Namespace
