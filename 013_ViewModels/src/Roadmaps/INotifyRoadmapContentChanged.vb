Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps
Public Interface INotifyRoadmapContentChanged

    ''' <summary>
    ''' The event carries plain EventArgs, so read ContentItems after it fires.
    ''' </summary>
    Event ContentItemsChanged(sender As Object, e As EventArgs)

    ReadOnly Property ContentItems As IEnumerable(Of ContentItem)

End Interface
End Namespace
