' Event contract for a change of selected roadmap, with a custom delegate that passes the sender
' and the new Roadmap.
Imports Models.Roadmaps
Namespace Roadmaps
Public Interface INotifySelectedRoadmapChanged

    Event SelectedRoadmapChanged As SelectedRoadmapChangedEventHandler

End Interface

''' <summary>
''' The Roadmap is a direct argument instead of an EventArgs subclass, so the delegate does not
''' follow the standard EventHandler pattern.
''' </summary>
Public Delegate Sub SelectedRoadmapChangedEventHandler(sender As Object, roadmap As Roadmap)
End Namespace
