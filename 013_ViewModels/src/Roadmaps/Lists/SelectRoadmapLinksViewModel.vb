' Chains four list view models over one data component system into a roadmap, goal, chapter and
' user story picker. A selection change at one level loads the next level from the data components
' using the selected item's id. Clearing a selection empties every level below it. Story loading
' filters by the current roadmap, goal and chapter together, and story selection is not watched,
' so stories end the chain.
Imports Models.Roadmaps
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement

Namespace Roadmaps.Lists
Partial Public Class SelectRoadmapLinksViewModel 
    Inherits ViewModelBase

#Region "Properties"

    Private _Roadmaps As RoadmapListViewModel
    Public ReadOnly Property Roadmaps As RoadmapListViewModel 
        Get 
            Return _Roadmaps
        End Get 
    End Property

    Private _Goals As Goals.Lists.GoalListViewModel
    Public ReadOnly Property Goals As Goals.Lists.GoalListViewModel 
        Get 
            Return _Goals
        End Get 
    End Property

    Private _Chapters As Chapters.Lists.ChapterListViewModel
    Public ReadOnly Property Chapters As Chapters.Lists.ChapterListViewModel 
        Get 
            Return _Chapters
        End Get 
    End Property

    Private _Stories As TaskManagement.UserStories.UserStoriesListViewModel
    Public ReadOnly Property Stories As TaskManagement.UserStories.UserStoriesListViewModel 
        Get 
            Return _Stories
        End Get 
    End Property

    Private _dataComponents As IRoadmapsDataComponentSystem
#End Region

#Region "Constructors"
    Public Sub New( ByVal dataComponents As IRoadmapsDataComponentSystem, Optional ByVal services As Services.IServicesFactory = Nothing, Optional ByVal commands As CommandComponentSystem = Nothing )

        _dataComponents = Me.ArgumentNull( dataComponents )
        ServicesFactory = services
        ' The same data components and services go to every child list, so all levels read from
        ' one source.
        _Roadmaps = New RoadmapListViewModel( dataComponents, services, commands )
        ' Each handler is attached only after its child is constructed, so selection changes
        ' raised inside a child's constructor are not seen here.
        AddHandler Roadmaps.SelectedRoadmapChanged, AddressOf HandleSelectedRoadmapChanged
        _Goals = New Goals.Lists.GoalListViewModel(dataComponents, services)
        AddHandler Goals.SelectedGoalChanged, AddressOf HandleSelectedGoalChanged
        _Chapters = New Chapters.Lists.ChapterListViewModel(dataComponents, services)
        AddHandler Chapters.SelectedChapterChanged, AddressOf HandleSelectedChapterChanged
        _Stories = New TaskManagement.UserStories.UserStoriesListViewModel(dataComponents, services)

    End Sub
#End Region

#Region "Event handlers"

    Public Async Sub HandleSelectedRoadmapChanged ( ByVal sender As Object, ByVal roadmap As Models.Roadmaps.Roadmap )

        If Not ( roadmap Is Nothing ) Then

            ' This branch only reloads goals; Chapters and Stories change only through the goal
            ' and chapter handlers.
            Await Goals.LoadGoalsAsync( Function(d) d.Goals.GetRoadmapGoals( roadmap.Id ) )
        
        Else

            ' All three lower levels are cleared so none keeps items belonging to the deselected
            ' roadmap.
            Goals.Clear()
            Chapters.Clear()
            Stories.Clear()

        End If

    End Sub

    Public Async Sub HandleSelectedGoalChanged(ByVal sender As Object, ByVal goal As Models.Roadmaps.Goals.Goal)

        If Not ( goal Is Nothing ) Then

            Await Chapters.LoadChaptersAsync(Function(d) d.Chapters.GetGoalChapters(goal.Id))

        Else

            Chapters.Clear()
            Stories.Clear()

        End If

    End Sub

    Public Async Sub HandleSelectedChapterChanged(ByVal sender As Object, ByVal chapter As Models.Roadmaps.Chapters.Chapter)

        If Not ( chapter Is Nothing ) Then

            ' A level without a selection contributes Guid.Empty. The goal and chapter ids are
            ' wrapped in one-element arrays, so stories are filtered by exactly the currently
            ' selected goal and chapter.
            Await Stories.LoadStoriesAsync(Function(d) d.UserStories.GetRoadmapUserStories(If( Roadmaps?.SelectedRoadmap?.Id, System.Guid.Empty ), { If( Goals?.SelectedGoal?.Id, System.Guid.Empty ) }, { If( Chapters?.SelectedChapter?.Id, System.Guid.Empty ) } ))

        Else

            Stories.Clear()

        End If

    End Sub
#End Region

End Class
End Namespace
