' Event contract that passes the sender and the ContentItem now selected.
Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps
Public Interface INotifySelectedRoadmapContentChanged

    Event SelectedContentItemChanged(sender As Object, item As ContentItem)

End Interface
End Namespace
