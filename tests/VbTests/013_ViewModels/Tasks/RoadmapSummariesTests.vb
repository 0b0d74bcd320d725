Imports HumanResourcesEnums
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement
Imports ViewModels.Roadmaps
Imports ViewModels.Roadmaps.Lists
Imports ViewModels.Roadmaps.Summaries
Imports Xunit

Public Class RoadmapSummariesTests

    ''' <summary>
    ''' A hand-written content source. Only ContentItems is backed by data, the other collections
    ''' stay Nothing, and the change event fires only when a test calls Changed.
    ''' </summary>
    Private Class Contents
        Implements INotifyRoadmapContentChanged
        Public Event ContentItemsChanged(sender As Object, e As EventArgs) Implements INotifyRoadmapContentChanged.ContentItemsChanged
        Public Property Items As New List(Of ContentItem)
        Public ReadOnly Property ContentItems As IEnumerable(Of ContentItem) Implements INotifyRoadmapContentChanged.ContentItems
            Get
                Return Items
            End Get
        End Property
        Public ReadOnly Property Goals As IEnumerable(Of Goal) Implements INotifyRoadmapContentChanged.Goals
        Public ReadOnly Property Chapters As IEnumerable(Of Chapter) Implements INotifyRoadmapContentChanged.Chapters
        Public ReadOnly Property Stories As IEnumerable(Of UserStory) Implements INotifyRoadmapContentChanged.Stories
        Public ReadOnly Property Tasks As IEnumerable(Of TaskData) Implements INotifyRoadmapContentChanged.Tasks
        Public Sub Changed()
            RaiseEvent ContentItemsChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Builds a goal item whose sub items are task items with the given states and points, each
    ''' task with a new id.
    ''' </summary>
    Private Shared Function Goal(ParamArray tasks As (State As AufgabenStatusInternals, Points As TaskPoints)()) As GoalContentItem
        Dim item = GoalContentItem.Create(New Goal() With {.Id = Guid.NewGuid()})
        item.SubItems = tasks.Select(Function(t) CType(TaskContentItem.Create(New TaskData() With {.TaskUID = Guid.NewGuid(), .StateType = t.State, .Points = t.Points}), ContentItem)).ToList()
        Return item
    End Function

    <Fact>
    Public Sub GoalSummaries_AddUpTheGoalsOfTheRoadmapWhenItsContentChanges()
        Dim contents As New Contents()
        Dim summaries As New RoadmapSummariesViewModel(contents)
        ' The content holds two goals and one top-level task. The first goal has a Completed P5
        ' and a Planed P3 task, the second a Neu P2 task, and the P8 task sits outside any goal.
        contents.Items.Add(Goal((AufgabenStatusInternals.Completed, TaskPoints.P5), (AufgabenStatusInternals.Planed, TaskPoints.P3)))
        contents.Items.Add(Goal((AufgabenStatusInternals.Neu, TaskPoints.P2)))
        contents.Items.Add(TaskContentItem.Create(New TaskData() With {.TaskUID = Guid.NewGuid(), .StateType = AufgabenStatusInternals.Neu, .Points = TaskPoints.P8}))
        contents.Changed()
        ' The summary is expected to count only the goals' tasks: 5 completed, 3 in work and 2 on
        ' hold. The loose Neu P8 task would otherwise have raised the on-hold figure.
        Assert.Equal(5, summaries.GoalSummaries.PointsCompleted)
        Assert.Equal(3, summaries.GoalSummaries.PointsInWork)
        Assert.Equal(2, summaries.GoalSummaries.PointsOnHold)
        ' Removing the first goal leaves the second goal and the loose task, so completed drops to
        ' 0 while on hold stays at 2.
        contents.Items.RemoveAt(0)
        contents.Changed()
        Assert.Equal(0, summaries.GoalSummaries.PointsCompleted)
        Assert.Equal(2, summaries.GoalSummaries.PointsOnHold)
    End Sub

End Class
