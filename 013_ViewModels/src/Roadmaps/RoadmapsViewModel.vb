' Builds the roadmap screen out of sub view models: a roadmap list, a content list that follows
' its selection, and task, scheduler and score views fed from the content list, plus four editors
' for chapters, goals, tasks and user stories. When the content list's selection changes, the item
' goes by its content type to the matching editor, together with the content list. The list, the
' content list and the chapter and story editors all get the same command component system. Data
' is loaded by LoadDataAsync, and SaveChanges saves the base state before the data component
' system.
Option Explicit On
Option Infer Off
Option Strict On

Imports Models.Enums
Imports Models.Roadmaps
Imports Models.Tracking
Imports ViewModels.Roadmaps.Goals.CustomPropertyValues
Imports ViewModels.Roadmaps.Lists
Imports ViewModels.Roadmaps.Scores
Imports ViewModels.Roadmaps.Scheduler
Imports ViewModels.Roadmaps.Chapters.Edit
Imports ViewModels.Roadmaps.Goals.Edit
Imports ViewModels.TaskManagement
Imports ViewModels.TaskManagement.UserStories

Namespace Roadmaps
    Public Class RoadmapsViewModel : Inherits AutoSaveViewModelBase

#Region "Services"

        ''' <summary>
        ''' Kept for SaveChanges; the list, contents, tasks and scheduler are registered with it in
        ''' the constructor.
        ''' </summary>
        Private ReadOnly _dataComponents As IRoadmapsDataComponentSystem
        Private ReadOnly _commands As CommandComponentSystem

#End Region


        ''' <summary>
        ''' Erzeugt einen neuen ViewModel für die Verwaltung von Roadmap Inhalten.
        ''' </summary>
        Public Sub New(ds As IRoadmapsDataComponentSystem)
            ' Both guards run before any field is set. AppSettingsManager is only checked here,
            ' not stored, so a data component system without it is refused up front.
            If ds Is Nothing Then Throw New ArgumentNullException(NameOf(ds))
            If ds.AppSettingsManager Is Nothing Then Throw New ArgumentNullException($"{NameOf(ds)}.{NameOf(ds.AppSettingsManager)}")
            _dataComponents = ds

            ' This single instance is passed to the roadmap list, the content list and the chapter
            ' and story editors, so all four share one command system.
            _commands = New CommandComponentSystem()

            ' The lists are built first: the content follows the list's selected roadmap, and the
            ' tasks, scheduler and scores follow the content. Scores is not registered with the
            ' data component system.
            _List = New RoadmapListViewModel(ds, Nothing, _commands)
            _Contents = New RoadmapContentListViewModel(ds, _List, Nothing, _commands)
            _Tasks = New RoadmapTasksListViewModel(_Contents, _Contents)
            _Scheduler = New RoadmapSchedulerViewModel(ds, _Contents)
            _Scores = New RoadmapScoresViewModel(ds, _Contents)
            _dataComponents.AddSubRepositories(New ViewModelBase() {
                _List,
                Contents,
                Tasks,
                Scheduler
            })

            ' Steuerungen für Inhalte
            ' The editors get the content list with each selection.
            _EditGoals = New EditGoalViewModel()
            _EditChapter = New EditChapterViewModel(ds, Nothing, _commands)
            _EditStory = New EditUserStoryViewModel(ds, Nothing, _commands)
            _EditTask = New FlatTaskViewModel()

            ' The content list's selection reaches the editors only through this handler.
            AddHandler Contents.SelectedItemChanged, AddressOf OnSelectedContentItemChanged

        End Sub

#Region "Commands"


#End Region


#Region "Statemanagement"


        ''' <summary>
        ''' Base state is saved first, then the data component system.
        ''' </summary>
        Public Overrides Sub SaveChanges()
            MyBase.SaveChanges()

            _dataComponents?.SaveChanges()
        End Sub

#End Region


#Region "List"

        Private ReadOnly _List As Lists.RoadmapListViewModel
        Public ReadOnly Property List As RoadmapListViewModel
            Get
                Return _List
            End Get
        End Property

        ''' <summary>
        ''' This runs as an Async Sub event handler, so the raiser does not wait and a new selection
        ''' can start before the previous editor call has finished. A Nothing item gives a Nothing
        ''' type, which matches no Case, so nothing happens.
        ''' </summary>
        Private Async Sub OnSelectedContentItemChanged(sender As Object, item As ContentItem)
            Select Case item?.Type
                Case Lists.ContentTyp.Chapter
                    ' Each cast relies on Type matching the item's subclass; if they disagree,
                    ' CType throws InvalidCastException.
                    Dim vm As ChapterContentItem = CType(item, ChapterContentItem)
                    Await EditChapter.SelectedChapterChangedAsync(vm?.Chapter, Contents)

                Case Lists.ContentTyp.Goal
                    Dim vm As GoalContentItem = CType(item, GoalContentItem)
                    Await EditGoals.SelectedGoalChangedAsync(vm?.Goal, Contents)

                Case Lists.ContentTyp.Task
                    Dim vm As TaskContentItem = CType(item, TaskContentItem)
                    ' Unlike the other three editors, the task editor is called synchronously.
                    EditTask.HandleSelectedTaskChanged(vm?.Task, Contents)

                Case Lists.ContentTyp.UserStory
                    Dim vm As UserStoryContentItem = CType(item, UserStoryContentItem)
                    Await EditStory.SelectedUserStoryChangedAsync(vm?.UserStory, Contents)

            End Select

        End Sub

        Private ReadOnly _Contents As Lists.RoadmapContentListViewModel
        Public ReadOnly Property Contents As RoadmapContentListViewModel
            Get
                Return _Contents
            End Get
        End Property

        Private ReadOnly _Tasks As Lists.RoadmapTasksListViewModel
        Public ReadOnly Property Tasks As RoadmapTasksListViewModel
            Get
                Return _Tasks
            End Get
        End Property

        Private ReadOnly _Scheduler As Scheduler.RoadmapSchedulerViewModel
        Public ReadOnly Property Scheduler As RoadmapSchedulerViewModel
            Get
                Return _Scheduler
            End Get
        End Property

        Private ReadOnly _Scores As Scores.RoadmapScoresViewModel
        Public ReadOnly Property Scores As RoadmapScoresViewModel
            Get
                Return _Scores
            End Get
        End Property


        Private ReadOnly _EditGoals As Goals.Edit.EditGoalViewModel
        Private ReadOnly _EditChapter As Chapters.Edit.EditChapterViewModel
        Private ReadOnly _EditStory As UserStories.EditUserStoryViewModel
        Private ReadOnly _EditTask As TaskManagement.FlatTaskViewModel

        Public ReadOnly Property EditGoals As Goals.Edit.EditGoalViewModel
            Get
                Return _EditGoals
            End Get
        End Property

        Public ReadOnly Property EditChapter As EditChapterViewModel
            Get
                Return _EditChapter
            End Get
        End Property

        Public ReadOnly Property EditStory As EditUserStoryViewModel
            Get
                Return _EditStory
            End Get
        End Property


        Public ReadOnly Property EditTask As FlatTaskViewModel
            Get
                Return _EditTask
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Each step is awaited before the next. So the content list's competence areas are loaded
        ''' before the roadmap list, whose selection the content list follows, and the standalone
        ''' scores load last.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task

            ' Kompetenzbereiche laden
            Await Contents.Scores.LoadDataAsync()

            ' Alle Roadmaps laden (ohne Details)
            Await List.LoadRoadmapsAsync()

            ' Kompetenzbereiche
            Await Scores.LoadDataAsync()

        End Function

#Region "Command System"


#End Region

    End Class
End Namespace
