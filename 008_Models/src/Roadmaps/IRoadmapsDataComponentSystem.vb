Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement

Namespace Roadmaps
    ''' <summary>
    ''' The data components that the roadmap view models load and save together: roadmaps, their
    ''' goals, chapters, user stories and tasks, and the scores of these in their score types.
    ''' </summary>
    Public Interface IRoadmapsDataComponentSystem
        Inherits IDataComponentSystem, IRoadmapsDataComponent, IGoalsDataComponent, IChaptersDataComponent, IUserStoryDataComponent, ITaskDataComponent, ScoreSystem.IScoreTypesDataComponent, ScoreSystem.IObjectScoresDataComponent
    End Interface
End Namespace
