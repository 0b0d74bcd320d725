Imports HumanResourcesEnums
Imports Models.Roadmaps
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.ScoreSystem
Imports ViewModels.Roadmaps
Imports ViewModels.Roadmaps.Lists
Imports Xunit

Public Class RoadmapContentTests

    <Fact>
    Public Async Function RoadmapContent_HangsChaptersUnderTheirGoalAndShowsTheScoresOfTheSelectedItem() As Task
        Dim roadmap = Guid.NewGuid()
        Dim goal As New Goal With {.Id = Guid.NewGuid(), .Name = "Ziel"}
        Dim chapter As New Chapter With {.Id = Guid.NewGuid(), .GoalId = goal.Id, .Name = "Kapitel"}
        Dim score As New ObjectScore With {.Id = Guid.NewGuid(), .ObjectType = ObjectScoreLinkTyp.Chapter, .ObjectId = chapter.Id, .Value = 4}
        ' Goals exist only for the roadmap id; any other id gets an empty array.
        Dim goals = New InterfaceFake(Of IGoalsRepository)().Answer("GetRoadmapGoals", Function(args) If(DirectCast(args(0), Guid) = roadmap, {goal}, New Goal() {})).Instance
        ' Chapters are requested with a list of goal ids, and the one chapter comes back only for
        ' the goal's id. Finding it therefore shows that the loaded goal ids were passed on.
        Dim chapters = New InterfaceFake(Of IChapterRepository)().Answer("GetGoalsChapters",
            Function(args) DirectCast(args(0), IEnumerable(Of Guid)).SelectMany(Function(id) If(id = goal.Id, {chapter}, New Chapter() {})).ToList()).Instance
        ' A score comes back only for the Chapter link type together with the chapter's id.
        Dim scores = New InterfaceFake(Of IObjectScoresRepository)().Answer("GetObjectScores",
            Function(args) If(CType(args(0), ObjectScoreLinkTyp) = ObjectScoreLinkTyp.Chapter AndAlso DirectCast(args(1), Guid) = chapter.Id, {score}, New ObjectScore() {})).Instance
        ' The data component system hands out the three repositories through its property getters.
        Dim dataComponents = New InterfaceFake(Of IRoadmapsDataComponentSystem)().
            Answer("get_Goals", Function(args) goals).Answer("get_Chapters", Function(args) chapters).Answer("get_ObjectScores", Function(args) scores).Instance
        Dim viewModel As New RoadmapContentListViewModel(dataComponents, New InterfaceFake(Of INotifySelectedRoadmapChanged)().Instance)

        Await viewModel.LoadContentItemsAsync(roadmap)

        ' The chapter is expected not as a top-level item but as the only sub item of the goal
        ' item.
        Dim goalItem = viewModel.ContentItems.Single(Function(x) x.Type = ContentTyp.Goal)
        Assert.Equal(chapter.Id, goalItem.SubItems.Single().Id)
        viewModel.SelectedItem = goalItem.SubItems.Single()
        ' Setting SelectedItem cannot be awaited, so this pause gives the score load it starts
        ' time to finish before Scores is checked.
        Await Task.Delay(200)
        Assert.Equal({score}, viewModel.Scores.Scores)
    End Function

    <Fact>
    Public Async Function RoadmapContent_DropsTheSelectionOfTheEarlierRoadmapWhenAnotherIsLoaded() As Task
        Dim first = Guid.NewGuid()
        Dim goal As New Goal With {.Id = Guid.NewGuid(), .Name = "Ziel"}
        ' Goals exist only for the first roadmap, so the second load below returns none.
        Dim goals = New InterfaceFake(Of IGoalsRepository)().Answer("GetRoadmapGoals", Function(args) If(DirectCast(args(0), Guid) = first, {goal}, New Goal() {})).Instance
        Dim dataComponents = New InterfaceFake(Of IRoadmapsDataComponentSystem)().Answer("get_Goals", Function(args) goals).Instance
        Dim viewModel As New RoadmapContentListViewModel(dataComponents, New InterfaceFake(Of INotifySelectedRoadmapChanged)().Instance)
        Await viewModel.LoadContentItemsAsync(first)
        ' A selection is made here so that the next load has one to drop.
        viewModel.SelectedItem = viewModel.ContentItems.Single()

        Await viewModel.LoadContentItemsAsync(Guid.NewGuid())

        ' Loading the other roadmap is expected to empty the list and to clear the selection left
        ' over from the first one.
        Assert.Empty(viewModel.ContentItems)
        Assert.Null(viewModel.SelectedItem)
    End Function

    <Fact>
    Public Async Function RoadmapsPage_OpensTheGoalSelectedInItsContentInTheGoalEditor() As Task
        Dim roadmap = Guid.NewGuid()
        Dim goal As New Goal With {.Id = Guid.NewGuid(), .Name = "Ziel"}
        Dim goals = New InterfaceFake(Of IGoalsRepository)().Answer("GetRoadmapGoals", Function(args) {goal}).Instance
        ' A fake with no answers, handed out as the settings manager the page asks the data
        ' components for.
        Dim settings = New InterfaceFake(Of Models.Common.ISettingsRepository)().Instance
        Dim dataComponents = New InterfaceFake(Of IRoadmapsDataComponentSystem)().
            Answer("get_Goals", Function(args) goals).Answer("get_AppSettingsManager", Function(args) settings).Instance
        Dim page As New RoadmapsViewModel(dataComponents)

        Await page.Contents.LoadContentItemsAsync(roadmap)
        ' Selecting the goal in the page's content list is expected to reach the goal editor with
        ' no further call.
        page.Contents.SelectedItem = page.Contents.ContentItems.Single()

        ' Same checks identity: the editor must hold the very Goal object from the repository, not
        ' a copy.
        Assert.Same(goal, page.EditGoals.Goal)
    End Function

    <Fact>
    Public Async Function RoadmapScores_PlaceTheLoadedGoalsOnTheFirstScoreCard() As Task
        Dim roadmap = Guid.NewGuid()
        Dim goal As New Goal With {.Id = Guid.NewGuid(), .Name = "Ziel"}
        Dim card As New ScoreCard With {.Id = Guid.NewGuid(), .Name = "Kompetenz", .SortId = 1}
        Dim result As New Models.ContentScoreResult With {.ObjectId = goal.Id, .X = 3, .Y = 4, .Size = 2}
        Dim goals = New InterfaceFake(Of IGoalsRepository)().Answer("GetRoadmapGoals", Function(args) {goal}).Instance
        ' The card with SortId 2 comes first in the returned array. Expecting card (SortId 1) to
        ' be selected shows the choice goes by SortId, not by array position.
        Dim cards = New InterfaceFake(Of IScoreCardRepository)().
            Answer("GetScoreCards", Function(args) {New ScoreCard With {.Id = Guid.NewGuid(), .Name = "Später", .SortId = 2}, card}).Instance
        ' Results come back only for the Goal link type, exactly the loaded goal's id and the
        ' selected card's id; any other combination gets an empty array.
        Dim scores = New InterfaceFake(Of IObjectScoresRepository)().Answer("GetObjectScoreContentResults",
            Function(args) If(CType(args(0), ObjectScoreLinkTyp) = ObjectScoreLinkTyp.Goal AndAlso DirectCast(args(1), IEnumerable(Of Guid)).SequenceEqual({goal.Id}) AndAlso DirectCast(args(2), Guid) = card.Id,
                              {result}, New Models.ContentScoreResult() {})).Instance
        Dim dataComponents = New InterfaceFake(Of IRoadmapsDataComponentSystem)().Answer("get_Goals", Function(args) goals).
            Answer("get_ScoreCards", Function(args) cards).Answer("get_ObjectScores", Function(args) scores).Instance
        Dim contents As New RoadmapContentListViewModel(dataComponents, New InterfaceFake(Of INotifySelectedRoadmapChanged)().Instance)
        ' The scores view model shares the data components and is given the content list, whose
        ' loaded goals decide which results it asks for.
        Dim viewModel As New ViewModels.Roadmaps.Scores.RoadmapScoresViewModel(dataComponents, contents)

        ' Cards are loaded before the contents, and results are expected once the contents have
        ' loaded. The pause lets the reload that follows that change finish.
        Await viewModel.LoadDataAsync()
        Await contents.LoadContentItemsAsync(roadmap)
        Await Task.Delay(200)

        Assert.Same(card, viewModel.SelectedCard)
        Assert.Equal({result}, viewModel.Results)
    End Function

    <Fact>
    Public Async Function ChapterEditor_ReportsASaveThatFails() As Task
        Dim reported As Boolean
        ' The handler only records that it was called.
        Dim handler = New InterfaceFake(Of ViewModels.Services.IExceptionHandler)().Answer("HandleException", Function(args) As Object
                                                                                                                reported = True
                                                                                                                Return Nothing
                                                                                                            End Function).Instance
        Dim services = New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Answer("GetExceptionHandler", Function(args) handler).Instance
        ' SaveChanges always throws, so no save can succeed.
        Dim dataComponents = New InterfaceFake(Of IChaptersDataComponentSystem)().Answer("SaveChanges", Function(args) As Object
                                                                                                          Throw New InvalidOperationException("Verbindung verloren")
                                                                                                      End Function).Instance
        Dim editor As New ViewModels.Roadmaps.Chapters.Edit.EditChapterViewModel(dataComponents, services)

        ' SaveAsync is expected to complete without the exception reaching the caller, after
        ' handing it to the exception handler.
        Await editor.SaveAsync()

        Assert.True(reported)
    End Function

End Class
