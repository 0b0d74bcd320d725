' Publishes a roadmap's content as five read-only sequences: generic content items, goals,
' chapters, user stories and tasks. It raises ContentItemsChanged with plain EventArgs, so
' subscribers must read the properties again to learn what changed. No member modifies content.
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement
Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps
Public Interface INotifyRoadmapContentChanged

    Event ContentItemsChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' ContentItem values carry a ContentTyp, so this one sequence can hold goals, chapters,
    ''' stories and tasks together.
    ''' </summary>
    ReadOnly Property ContentItems As IEnumerable(Of ContentItem)
    ReadOnly Property Goals As IEnumerable(Of Goal)
    ReadOnly Property Chapters As IEnumerable(Of Chapter)
    ReadOnly Property Stories As IEnumerable(Of UserStory)
    ReadOnly Property Tasks As IEnumerable(Of TaskData)

End Interface
End Namespace
