Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement

Namespace Roadmaps
    ''' <summary>
    ''' The data components that the roadmap view models load and save together: roadmaps, their
    ''' goals, chapters, user stories and tasks, with what the chapter and story editors offer, and
    ''' the scores of these in their score cards and types.
    ''' </summary>
    Public Interface IRoadmapsDataComponentSystem
        Inherits IDataComponentSystem, IRoadmapsDataComponent, IGoalsDataComponentSystem, IChaptersDataComponentSystem, IUserStoryDataComponentSystem, ScoreSystem.IScoreCardsDataComponent, ScoreSystem.IScoreTypesDataComponent, ScoreSystem.IObjectScoresDataComponent

        ''' <summary>
        ''' The settings the roadmap pages keep; the roadmaps page needs it.
        ''' </summary>
        ReadOnly Property AppSettingsManager As Common.ISettingsRepository

        ''' <summary>
        ''' Takes the view models of a page whose changes the data components save.
        ''' </summary>
        Sub AddSubRepositories(viewModels As IEnumerable(Of Object))
    End Interface
End Namespace
