' Loads the goals, chapters, user stories and tasks of the selected roadmap and presents them as
' one flat ContentItem collection whose items link to their children through SubItems. A
' SelectedRoadmapChanged event stores the roadmap and starts LoadContentItemsAsync. That method
' fetches each level on a background task, using the ids of the level above, then assigns the four
' typed lists and ContentItems. Create, open, remove and duplicate actions act on SelectedItem and
' go through the optional command components. They keep both the typed lists and ContentItems up
' to date and call RefreshParents after adding items. Edits to hooked items mark the entity as
' changed in the data components and start the inherited auto-save.
Imports Models.Extensions
Imports Models.Enums
Imports Models.Common.Collections
Imports Models.Roadmaps
Imports Models.Roadmaps.Goals
Imports Models.Roadmaps.Goals.Extensions
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Chapters.Extensions
Imports ViewModels.Roadmaps.Goals.CreateGoalPreset
Imports Models.TaskManagement
Imports Models.TaskManagement.Extensions
Imports Models.Tasks
Imports HumanResourcesEnums
Imports ViewModels.Roadmaps.Commands
Imports ViewModels.Roadmaps.Goals
Imports ViewModels.Roadmaps.Chapters
Imports ViewModels.TaskManagement.UserStories
Imports ViewModels.Tasks
Imports ViewModels.ScoreSystem.Scores
Imports ViewModels.Services

Namespace Roadmaps.Lists
    Partial Public Class RoadmapContentListViewModel
        Inherits AutoSaveViewModelBase
        Implements INotifyRoadmapContentChanged, INotifySelectedRoadmapContentChanged, INotifyContentChanged

        ''' <summary>
        ''' Score editor built in the constructor from the same data components; it receives this
        ''' instance both as a constructor argument and through AddListener.
        ''' </summary>
        Public ReadOnly Property Scores As EditScoresViewModel

        ''' <summary>
        ''' Runs the base save first, then commits the data components; the null-conditional call
        ''' skips the second step when _dataComponents is Nothing.
        ''' </summary>
        Public Overrides Sub SaveChanges()
            MyBase.SaveChanges()
            _dataComponents?.SaveChanges()
        End Sub

        ''' <summary>
        ''' Nothing is loaded here: content stays empty until the first SelectedRoadmapChanged
        ''' event. When commands is Nothing, every Can property returns False, so the create, open
        ''' and duplicate actions return without effect, while removal still works through the data
        ''' components.
        ''' </summary>
        Sub New(dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem, selectedRoadmapChanged As INotifySelectedRoadmapChanged, Optional services As IServicesFactory = Nothing, Optional commands As CommandComponentSystem = Nothing)
            _dataComponents = Me.ArgumentNull(dataComponents, Nothing)
            SetServices(services)
            _commands = commands
            _Scores = New EditScoresViewModel(dataComponents, Me, services)
            _Scores.AddListener(Me)

            ' Kept so Dispose can detach the handler subscribed on the next line.
            _notifySelectedRoadmapChanged = selectedRoadmapChanged
            AddHandler selectedRoadmapChanged.SelectedRoadmapChanged, AddressOf HandleSelectedRoadmapChanged
        End Sub

        Private _notifySelectedRoadmapChanged As INotifySelectedRoadmapChanged

        ''' <summary>
        ''' Every read, MarkAsChanged, Delete and SaveChanges in this class goes through this
        ''' object, including the calls made on the background load thread.
        ''' </summary>
        Private _dataComponents As IRoadmapsDataComponentSystem
        ''' <summary>
        ''' Optional; the Can properties cast it to the edit-story, create-task and edit-task
        ''' component interfaces, and each returns False when it is Nothing.
        ''' </summary>
        Private _commands As CommandComponentSystem

        ''' <summary>
        ''' The private setter is fed only by LoadContentItemsAsync. It moves the PropertyChanged
        ''' subscriptions from the old goals to the new ones, so only goals of the current load mark
        ''' changes. The value is copied into a List so CreateGoal and RemoveGoal can add to it and
        ''' remove from it.
        ''' </summary>
        Public Property [Goals] As IEnumerable(Of Goal) Implements INotifyRoadmapContentChanged.Goals
            Get
                Return _goalItems
            End Get
            Private Set(value As IEnumerable(Of Goal))
                ' List does not override Equals, so this is a reference check; because the stored
                ' list is always a fresh ToList copy, a newly loaded sequence never matches and
                ' always rewires the handlers.
                If Object.Equals(_goalItems, value) Then Return
                ' Detaching before replacing matters: otherwise a goal from a previous roadmap
                ' could still trigger MarkAsChanged and an auto-save.
                If _goalItems IsNot Nothing Then
                    _goalItems.ForEach(
                        Sub(s As Goal)
                            RemoveHandler s.PropertyChanged, AddressOf HandleItemPropertyChanged
                        End Sub
                    )
                End If
                _goalItems = value.ToList
                If _goalItems IsNot Nothing Then
                    _goalItems.ForEach(
                        Sub(s As Goal)
                            AddHandler s.PropertyChanged, AddressOf HandleItemPropertyChanged
                        End Sub
                    )
                End If
                OnPropertyChanged()
            End Set
        End Property
        Private _goalItems As List(Of Goal)
        ''' <summary>
        ''' Same handler swap and list copy as Goals, for chapters; CreateChapter and RemoveChapter
        ''' edit the copied list directly.
        ''' </summary>
        Public Property Chapters As IEnumerable(Of Chapter) Implements INotifyRoadmapContentChanged.Chapters
            Get
                Return _chapterItems
            End Get
            Private Set(value As IEnumerable(Of Chapter))
                If Object.Equals(_chapterItems, value) Then Return
                If _chapterItems IsNot Nothing Then
                    _chapterItems.ForEach(
                        Sub(s As Chapter)
                            RemoveHandler s.PropertyChanged, AddressOf HandleItemPropertyChanged
                        End Sub
                    )
                End If
                _chapterItems = value.ToList
                If _chapterItems IsNot Nothing Then
                    _chapterItems.ForEach(
                        Sub(s As Chapter)
                            AddHandler s.PropertyChanged, AddressOf HandleItemPropertyChanged
                        End Sub
                    )
                End If
                OnPropertyChanged()
            End Set
        End Property
        Private _chapterItems As List(Of Chapter)
        ''' <summary>
        ''' Same handler swap as Goals and Chapters, but with a public setter, so outside code can
        ''' replace the stories and have them hooked.
        ''' </summary>
        Public Property Stories As IEnumerable(Of UserStory) Implements INotifyRoadmapContentChanged.Stories
            Get
                Return _storyItems
            End Get
            Set(value As IEnumerable(Of UserStory))
                If Object.Equals(_storyItems, value) Then Return
                If _storyItems IsNot Nothing Then
                    _storyItems.ForEach(
                        Sub(s As UserStory)
                            RemoveHandler s.PropertyChanged, AddressOf HandleItemPropertyChanged
                        End Sub
                    )
                End If
                _storyItems = value.ToList
                If _storyItems IsNot Nothing Then
                    _storyItems.ForEach(
                        Sub(s As UserStory)
                            AddHandler s.PropertyChanged, AddressOf HandleItemPropertyChanged
                        End Sub
                    )
                End If
                OnPropertyChanged()
            End Set
        End Property
        Private _storyItems As List(Of UserStory)
        ''' <summary>
        ''' Unlike the other three setters, this one attaches no PropertyChanged handlers; it only
        ''' copies the sequence into the list that the task actions add to and remove from.
        ''' </summary>
        Public Property Tasks As IEnumerable(Of TaskData) Implements INotifyRoadmapContentChanged.Tasks
            Get
                Return _taskItems
            End Get
            Set(value As IEnumerable(Of TaskData))
                If Object.Equals(_taskItems, value) Then Return
                _taskItems = value.ToList
                OnPropertyChanged()
            End Set
        End Property
        Private _taskItems As List(Of TaskData)

        ''' <summary>
        ''' Shared handler for every hooked item. The Select Case compares exact runtime types, so a
        ''' subclass of Goal, Chapter, UserStory or TaskData matches no branch. HasChanges and
        ''' OnSaveChanges still run in that case.
        ''' </summary>
        Private Sub HandleItemPropertyChanged(sender As Object, e As Global.System.ComponentModel.PropertyChangedEventArgs)
            'Chnaged Flag
            If sender Is Nothing Then Return
            Select Case sender.GetType
                Case GetType(Goal)
                    _dataComponents.Goals.MarkAsChanged(sender)
                Case GetType(Chapter)
                    _dataComponents.Chapters.MarkAsChanged(sender)
                Case GetType(UserStory)
                    _dataComponents.UserStories.MarkAsChanged(sender)
                Case GetType(TaskData)
                    _dataComponents.Tasks.MarkAsChanged(sender)
            End Select
            HasChanges = True
            OnSaveChanges()
        End Sub

#Region "Content"

        ''' <summary>
        ''' Raised through OnContentChanged, the INotifyContentChanged member that other view models
        ''' call; this class calls the same member on its own registered notifiers after an item is
        ''' opened.
        ''' </summary>
        Public Event ContentChanged As ContentChangedEventHandler
        Delegate Sub ContentChangedEventHandler(sender As Object, e As EventArgs)
        Public Sub OnContentChanged() Implements INotifyContentChanged.OnContentChanged
            RaiseEvent ContentChanged(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Serves as a general refresh signal: it fires on every CollectionChanged of the current
        ''' collection, when ContentItems is replaced, when the expand level changes, and after
        ''' OpenItem.
        ''' </summary>
        Public Event ContentItemsChanged As INotifyRoadmapContentChanged.ContentItemsChangedEventHandler Implements INotifyRoadmapContentChanged.ContentItemsChanged
        ''' <summary>
        ''' The optional sender and e parameters let this method be attached directly as the
        ''' CollectionChanged handler; the event is always raised with Me and an empty EventArgs.
        ''' </summary>
        Private Sub OnContentItemsChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            RaiseEvent ContentItemsChanged(Me, New EventArgs)
        End Sub
        ''' <summary>
        ''' Interface view of the same collection that ContentItems exposes.
        ''' </summary>
        Private ReadOnly Property INotifyRoadmapContentChanged_ContentItems As IEnumerable(Of ContentItem) Implements INotifyRoadmapContentChanged.ContentItems
            Get
                Return _contentItems
            End Get
        End Property
        ''' <summary>
        ''' Each load builds new ContentItem objects, so the setter rebuilds the selection by
        ''' matching Id and Type. Example: if a goal with Id X is selected before a reload, the new
        ''' goal item with Id X becomes SelectedItem. If no match exists, SelectedItem becomes
        ''' Nothing and SelectedItemChanged fires with Nothing.
        ''' </summary>
        Public Property ContentItems As ObservableCollection(Of ContentItem)
            Get
                Return _contentItems
            End Get
            Set(value As ObservableCollection(Of ContentItem))
                If Object.Equals(_contentItems, value) Then Return
                _contentItems = value
                OnPropertyChanged()
                ' The handler is attached after PropertyChanged, so a binding has already switched
                ' to the new collection before its changes are reported.
                If _contentItems IsNot Nothing Then
                    AddHandler _contentItems.CollectionChanged, AddressOf OnContentItemsChanged
                End If
                OnContentItemsChanged()
                SelectedItem = If(_selectedItem Is Nothing OrElse _contentItems Is Nothing, Nothing, _contentItems.FirstOrDefault(Function(s) s.Id = _selectedItem.Id AndAlso s.Type = _selectedItem.Type))
            End Set
        End Property
        ''' <summary>
        ''' Created empty so the create actions can add items even before the first load replaces
        ''' it.
        ''' </summary>
        Private _contentItems As New ObservableCollection(Of ContentItem)
        ''' <summary>
        ''' Set only by HandleSelectedRoadmapChanged. The create actions read its Id, Name, Color
        ''' and CustomerId, and TryLoadContentItemsAsync does nothing while it is Nothing.
        ''' </summary>
        Private _selectedRoadmap As Roadmap

        Public Event SelectedItemChanged As INotifySelectedRoadmapContentChanged.SelectedContentItemChangedEventHandler Implements INotifySelectedRoadmapContentChanged.SelectedContentItemChanged
        Private Sub OnSelectedItemChanged(item As ContentItem)
            RaiseEvent SelectedItemChanged(Me, item)
        End Sub
        ''' <summary>
        ''' Setting it notifies IsItemSelected and CanCreateChapter, which are derived from it, then
        ''' raises SelectedItemChanged with the new value, which may be Nothing.
        ''' </summary>
        Public Property SelectedItem As ContentItem
            Get
                Return _selectedItem
            End Get
            Set(value As ContentItem)
                If Object.Equals(_selectedItem, value) Then Return
                _selectedItem = value
                OnPropertyChanged()
                OnPropertyChanged(NameOf(IsItemSelected))
                OnPropertyChanged(NameOf(CanCreateChapter))
                OnSelectedItemChanged(value)
            End Set
        End Property
        Private _selectedItem As ContentItem
        Public ReadOnly Property IsItemSelected As Boolean
            Get
                Return _selectedItem IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Single backing field for both ContentExpandLevel, an enum view, and
        ''' ContentExpandLevelValue, an integer view.
        ''' </summary>
        Private _contentExpandLevelValue As Integer = 3
        ''' <summary>
        ''' The setter routes through ContentExpandLevelValue, so a real change raises both property
        ''' notifications and ContentItemsChanged; this property's own notification fires even when
        ''' the value is unchanged.
        ''' </summary>
        Public Property ContentExpandLevel As ContentTyp
            Get
                Return CType(_contentExpandLevelValue, ContentTyp)
            End Get
            Set(value As ContentTyp)
                ContentExpandLevelValue = CInt(value)
                OnPropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' A change raises ContentItemsChanged without reloading, so listeners redraw the existing
        ''' items at the new depth.
        ''' </summary>
        Public Property ContentExpandLevelValue As Integer
            Get
                Return _contentExpandLevelValue
            End Get
            Set(value As Integer)
                If _contentExpandLevelValue = value Then Return
                _contentExpandLevelValue = value
                OnPropertyChanged()
                OnContentItemsChanged()
            End Set
        End Property

        Private _showTasks As Boolean

        ''' <summary>
        ''' A change starts a complete reload of the selected roadmap; the async call is not
        ''' awaited, so the setter returns before loading finishes.
        ''' </summary>
        Public Property ShowTasks As Boolean
            Get
                Return _showTasks
            End Get
            Set(value As Boolean)
                If _showTasks = value Then Return
                _showTasks = value
                OnPropertyChanged()
                TryLoadContentItemsAsync()
            End Set
        End Property

        ''' <summary>
        ''' Runs on the background task started by LoadContentItemsAsync. Each level is queried by
        ''' the ids of the levels above it. Example: goals G1 and G2 of the roadmap lead to the
        ''' chapters of G1 and G2. Stories are then queried by the roadmap, the goal ids and the
        ''' chapter ids, and tasks by all of those plus the story ids. The id variables are deferred
        ''' LINQ projections over the fetched sequences.
        ''' </summary>
        Private Function GetContentItems(roadmapId As Guid) As ContentItemsLoadingResult
            Dim result As New ContentItemsLoadingResult
            result.Goals = GetGoals(roadmapId)
            Dim goalIds = result.Goals.Select(Function(s) s.Id)
            result.Chapters = GetChapters(goalIds)
            Dim chapterIds = result.Chapters.Select(Function(s) s.Id)
            result.Stories = GetUserStories(roadmapId, goalIds, chapterIds)
            Dim storyIds = result.Stories.Select(Function(s) s.Id)
            result.Tasks = GetTasks(roadmapId, goalIds, chapterIds, storyIds)
            ' The ObservableCollection constructor copies the list, so the SubItems queries built
            ' in CreateContentItems still read that temporary list and not this collection.
            result.ContentItems = New ObservableCollection(Of ContentItem)(CreateContentItems(result.Goals, result.Chapters, result.Stories, result.Tasks))
            Return result
        End Function

        ''' <summary>
        ''' Items are appended in the order goals, chapters, stories, tasks. Each item's SubItems is
        ''' then a deferred query for the items whose ParentId equals its Id. Example: a chapter
        ''' with ParentId G1 shows up under G1, while items without a ParentId show up under no
        ''' item. The parent match uses Id only, not Type.
        ''' </summary>
        Private Function CreateContentItems(goalList As IEnumerable(Of Goal), chapterList As IEnumerable(Of Chapter), storyList As IEnumerable(Of UserStory), taskList As IEnumerable(Of TaskData)) As IEnumerable(Of ContentItem)
            Dim items As New List(Of ContentItem)
            items.AddRange(goalList.Select(Function(s) GoalContentItem.Create(s)))
            items.AddRange(chapterList.Select(Function(s) ChapterContentItem.Create(s)))
            items.AddRange(storyList.Select(Function(s) UserStoryContentItem.Create(s)))
            items.AddRange(taskList.Select(Function(s) TaskContentItem.Create(s)))
            'Parents
            For Each item In items
                item.SubItems = items.Where(Function(s) If(s.ParentId.HasValue, s.ParentId.Value = item.Id, False))
            Next
            Return items
        End Function

        ''' <summary>
        ''' The four fetch helpers below pass straight through to the matching data component.
        ''' </summary>
        Private Function GetGoals(roadmapId As Guid) As IEnumerable(Of Goal)
            Return _dataComponents.Goals.GetRoadmapGoals(roadmapId)
        End Function
        Private Function GetChapters(goalIds As IEnumerable(Of Guid)) As IEnumerable(Of Chapter)
            Return _dataComponents.Chapters.GetGoalsChapters(goalIds)
        End Function
        Private Function GetUserStories(roadmapId As Guid, goalIds As IEnumerable(Of Guid), chapterIds As IEnumerable(Of Guid)) As IEnumerable(Of UserStory)
            Return _dataComponents.UserStories.GetRoadmapUserStories(roadmapId, goalIds, chapterIds)
        End Function

        Private Function GetTasks(roadmapId As Guid, goalIds As IEnumerable(Of Guid), chapterIds As IEnumerable(Of Guid), storyIds As IEnumerable(Of Guid)) As IEnumerable(Of TaskData)
            Return _dataComponents.Tasks.GetRoadmapContentTasks(roadmapId, goalIds, chapterIds, storyIds)
        End Function

        ''' <summary>
        ''' Rebinds every SubItems query to the live _contentItems collection. Call it after adding
        ''' items, because until it runs the queries from CreateContentItems still read the
        ''' load-time list and miss new items.
        ''' </summary>
        Private Sub RefreshParents()
            'Parents
            For Each item In _contentItems
                item.SubItems = _contentItems.Where(Function(s) If(s.ParentId.HasValue, s.ParentId.Value = item.Id, False))
            Next
        End Sub

        ''' <summary>
        ''' Pairs of content type and listener; duplicates are allowed, and a listener registered
        ''' twice is notified twice. The Open actions notify every listener whose key matches the
        ''' opened item's type.
        ''' </summary>
        Private _contentChangedNotifier As New List(Of KeyValuePair(Of ContentTyp, INotifyContentChanged))
        Public Sub AddContentChangedNotifier(contentTyp As ContentTyp, notifyContentChanged As INotifyContentChanged)
            _contentChangedNotifier.Add(New KeyValuePair(Of ContentTyp, INotifyContentChanged)(contentTyp, notifyContentChanged))
        End Sub

        ''' <summary>
        ''' True only when a command component exists and it supplies a create-goal command.
        ''' </summary>
        Public ReadOnly Property CanCreateGoal As Boolean
            Get
                Return _commands?.GetCreateGoalCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Requires a selected roadmap, whose id, color and name become the goal's roadmap
        ''' assignment. The goal is hooked by hand here because the Goals setter is bypassed. It is
        ''' added to both the goal list and the content collection, then the parent links are
        ''' rebuilt.
        ''' </summary>
        Public Sub CreateGoal(Optional subGoal As Boolean = False)
            If Not CanCreateGoal Then Return
            Dim roadmapPreset As New RoadmapAssignmentPreset With {
                .RoadmapId = _selectedRoadmap.Id,
                .RoadmapColor = _selectedRoadmap.Color,
                .RoamapName = _selectedRoadmap.Name
            }
            ' subGoal only takes effect when a goal is selected; with a chapter selected or
            ' nothing selected, the new goal is created without a parent.
            Dim hasParent As Boolean = subGoal AndAlso IsItemSelected AndAlso _selectedItem.Type = ContentTyp.Goal
            Dim result = _commands.GetCreateGoalCommand.CreateGoal(New CreateGoalPreset With {
                .Assignments = {roadmapPreset},
                .ParentId = If(hasParent, _selectedItem.Id, Nothing),
                .ParentName = If(hasParent, _selectedItem.Name, Nothing)
            })
            If result IsNot Nothing Then
                _goalItems?.Add(result)
                AddHandler result.PropertyChanged, AddressOf HandleItemPropertyChanged
                _contentItems.Add(GoalContentItem.Create(result))
                RefreshParents()
            End If
        End Sub

        ''' <summary>
        ''' Asks for the edit-story command with Nothing instead of the data components only to test
        ''' that it exists; CreateUserStory asks again with _dataComponents.
        ''' </summary>
        Public ReadOnly Property CanCreateUserStory As Boolean
            Get
                Return CType(_commands, IEditUserStoryCommandComponent)?.GetEditUserStoryCommand(Nothing) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The new story is attached to the selected goal, or else to the selected chapter, or else
        ''' directly to the roadmap. The task preset overwrites always carry the roadmap id and
        ''' customer, and the goal id is added only when a goal is selected.
        ''' </summary>
        Public Sub CreateUserStory()
            If Not CanCreateUserStory Then Return
            Dim preset As New CreateUserStoryPreset
            If IsItemSelected AndAlso _selectedItem.Type = ContentTyp.Goal Then
                preset.GoalId = _selectedItem.Id
                preset.GoalName = _selectedItem.Name
                preset.TaskPresetOverwritings.Overwrite("GoalId", _selectedItem.Id)
            ElseIf IsItemSelected AndAlso _selectedItem.Type = ContentTyp.Chapter Then
                preset.ChapterId = _selectedItem.Id
                preset.ChapterName = _selectedItem.Name
            Else
                preset.RoadmapId = _selectedRoadmap.Id
                preset.RoadmapName = _selectedRoadmap.Name
            End If
            preset.TaskPresetOverwritings.Overwrite("RoadmapId", _selectedRoadmap.Id)
            preset.TaskPresetOverwritings.Overwrite("CustomerUID", _selectedRoadmap.CustomerId)
            Dim result = CType(_commands, IEditUserStoryCommandComponent).GetEditUserStoryCommand(_dataComponents)?.CreateUserStory(preset)
            If result IsNot Nothing Then
                _contentItems.Add(UserStoryContentItem.Create(result))
                ' Loads the tasks that already belong to the new story so they appear beneath it
                ' straight away; they are added to both the task list and the content collection.
                Dim preloadTasks = _dataComponents.Tasks.GetUserStoryTasks(result.Id, Nothing)
                _taskItems.AddRange(preloadTasks)
                _contentItems.AddRange(preloadTasks.Select(Function(s) TaskContentItem.Create(s)))
                RefreshParents()
                HasChanges = True
                OnSaveChanges()
            End If
        End Sub


        ''' <summary>
        ''' True only with a goal or chapter selected and a create-chapter command available;
        ''' SelectedItem raises its notification.
        ''' </summary>
        Public ReadOnly Property CanCreateChapter As Boolean
            Get
                Return IsItemSelected AndAlso _commands?.GetCreateChapterCommand IsNot Nothing AndAlso (_selectedItem.Type = ContentTyp.Goal OrElse _selectedItem.Type = ContentTyp.Chapter)
            End Get
        End Property

        ''' <summary>
        ''' With a chapter selected, the new chapter goes into that chapter's goal, as a child of
        ''' the selection when subChapter is True and otherwise as a sibling. With a goal selected,
        ''' it becomes a top-level chapter of that goal and subChapter is ignored.
        ''' </summary>
        Public Sub CreateChapter(Optional subChapter As Boolean = False)
            If Not CanCreateChapter Then Return
            Dim preset As CreateChapterPreset
            If _selectedItem.Type = ContentTyp.Chapter Then
                ' parentGoal is the selected chapter, looked up in the loaded list to read its
                ' GoalId and GoalName; if the chapter is not in the list, nothing is created.
                Dim parentGoal = _chapterItems.FirstOrDefault(Function(s) s.Id = _selectedItem.Id)
                If parentGoal Is Nothing Then Return
                preset = New CreateChapterPreset With {.GoalId = parentGoal.GoalId, .GoalName = parentGoal.GoalName, .ParentId = If(subChapter, _selectedItem.Id, Nothing), .ParentName = If(subChapter, _selectedItem.Name, Nothing)}
            Else
                preset = New CreateChapterPreset With {.GoalId = _selectedItem.Id, .GoalName = _selectedItem.Name}
            End If

            Dim result = _commands.GetCreateChapterCommand.CreateChapter(preset)
            If result IsNot Nothing Then
                _chapterItems.Add(result)
                AddHandler result.PropertyChanged, AddressOf HandleItemPropertyChanged
                _contentItems.Add(ChapterContentItem.Create(result))
                RefreshParents()
            End If
        End Sub

        Public ReadOnly Property CanCreateTask As Boolean
            Get
                Return CType(_commands, ICreateTaskCommandComponent)?.GetCreateTaskCommand(Nothing) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The task id is generated here so the created task can be reread with GetTask once the
        ''' command reports success as a Boolean. The creator falls back to Guid.Empty when no
        ''' employment id is available, while the editor receives the raw value.
        ''' </summary>
        Public Sub CreateTask()
            If Not CanCreateTask Then Return
            Dim preset As New NewTaskData With {
                .TaskOrFeedUID = Guid.NewGuid,
                .CreatorEmploymentUID = If(GetUserEmploymentId(), Guid.Empty),
                .EditorUID = GetUserEmploymentId(),
                .CustomerUID = _selectedRoadmap.CustomerId,
                .Kind = TaskArten.Planended,
                .RoadmapId = _selectedRoadmap.Id
            }
            ' Exactly one parent link is set, chosen by the selected item's type; with nothing
            ' selected, the task hangs only on the roadmap.
            If IsItemSelected Then
                Select Case _selectedItem.Type
                    Case ContentTyp.Task
                        preset.ParentTaskOrAnsweredFeedUID = _selectedItem.Id
                    Case ContentTyp.UserStory
                        preset.StoryId = _selectedItem.Id
                    Case ContentTyp.Chapter
                        preset.ChapterId = _selectedItem.Id
                    Case ContentTyp.Goal
                        preset.GoalId = _selectedItem.Id
                End Select
            End If
            ' The command receives the UIDs of all tasks currently loaded together with the
            ' preset.
            Dim result = CType(_commands, ICreateTaskCommandComponent).GetCreateTaskCommand(Nothing).CreateTask(preset, _taskItems.Select(Function(s) s.TaskUID))
            If result Then
                Dim newTask = _dataComponents.Tasks.GetTask(preset.TaskOrFeedUID)
                _taskItems.Add(newTask)
                _contentItems.Add(New TaskContentItem(newTask))
                RefreshParents()
            End If
        End Sub

        Public ReadOnly Property CanDuplicateTask As Boolean
            Get
                Return CType(_commands, ICreateTaskCommandComponent)?.GetCreateTaskCommand(Nothing) IsNot Nothing AndAlso IsItemSelected AndAlso _selectedItem.Type = ContentTyp.Task
            End Get
        End Property

        ''' <summary>
        ''' Dispatches by the selected item's type, then raises ContentItemsChanged even when the
        ''' chosen Open action returned early.
        ''' </summary>
        Public Sub OpenItem()
            If IsItemSelected Then
                Select Case _selectedItem.Type
                    Case ContentTyp.Goal
                        OpenGoal()
                    Case ContentTyp.UserStory
                        OpenUserStory()
                    Case ContentTyp.Task
                        OpenTask()
                    Case ContentTyp.Chapter
                        OpenChapter()
                End Select
                OnContentItemsChanged()
            End If
        End Sub

        Public ReadOnly Property CanOpenGoal As Boolean
            Get
                Return _commands?.GetOpenGoalCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Requires a selected GoalContentItem, which OpenItem guarantees. The edited goal is
        ''' copied into the existing Goal object instead of replacing it, so the instances held by
        ''' _goalItems and the content item stay valid. Listeners registered for the Goal type are
        ''' then notified.
        ''' </summary>
        Public Sub OpenGoal()
            If Not CanOpenGoal Then Return
            Dim goalItem = CType(_selectedItem, GoalContentItem)
            Dim result = _commands.GetOpenGoalCommand.OpenGoal(goalItem.Id)
            If result Is Nothing Then Return
            goalItem.Goal.CopyFrom(result, Nothing)
            'Notify Content Changed
            For Each content In _contentChangedNotifier?.Where(Function(s) s.Key = ContentTyp.Goal)
                content.Value?.OnContentChanged()
            Next
        End Sub

        Public ReadOnly Property CanOpenChapter As Boolean
            Get
                Return _commands?.GetOpenChapterCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same pattern as OpenGoal for a selected ChapterContentItem: copy the edited chapter into
        ''' the existing object, then notify Chapter listeners.
        ''' </summary>
        Public Sub OpenChapter()
            If Not CanOpenChapter Then Return
            Dim chapterItem = CType(_selectedItem, ChapterContentItem)
            Dim result = _commands.GetOpenChapterCommand.OpenChapter(_selectedItem.Id)
            If result Is Nothing Then Return
            chapterItem.Chapter.CopyFrom(result, Nothing)
            'Notify Content Changed
            For Each content In _contentChangedNotifier?.Where(Function(s) s.Key = ContentTyp.Chapter)
                content.Value?.OnContentChanged()
            Next
        End Sub

        Public ReadOnly Property CanOpenUserStory As Boolean
            Get
                Return CType(_commands, IEditUserStoryCommandComponent)?.GetEditUserStoryCommand(Nothing) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' After the story is edited, its loaded tasks are reconciled with the tasks the data
        ''' components now report for it. Tasks that are no longer reported are removed from both
        ''' lists, and newly reported tasks are added. Tasks present on both sides are left as
        ''' loaded and are not refreshed.
        ''' </summary>
        Public Sub OpenUserStory()
            If Not CanOpenUserStory Then Return
            Dim storyItem = CType(_selectedItem, UserStoryContentItem)
            Dim result = CType(_commands, IEditUserStoryCommandComponent).GetEditUserStoryCommand(_dataComponents).EditUserStory(_selectedItem.Id)
            If result Is Nothing Then Return
            storyItem.UserStory.CopyFrom(result, Nothing)
            'Notify Content Changed
            For Each content In _contentChangedNotifier?.Where(Function(s) s.Key = ContentTyp.UserStory)
                content.Value?.OnContentChanged()
            Next
            ' LoadedTaskIds are the in-memory tasks whose StoryId is the edited story; NewTasks is
            ' the current set from the data components.
            Dim roomStoryTasks As New With {
                .LoadedTaskIds = _taskItems.Where(Function(s) If(s.StoryId.HasValue, s.StoryId.Value = result.Id, False)).Select(Function(s) s.TaskUID).ToList,
                .NewTasks = _dataComponents.Tasks.GetUserStoryTasks(result.Id, Nothing),
                .NotLoadedTasKIds = CType(Nothing, IEnumerable(Of Guid))
            }
            ' Example: loaded {A, B} and reported {B, C} give NotLoadedTasKIds {A}, so A is
            ' removed, C is added below, and B stays.
            roomStoryTasks.NotLoadedTasKIds = _taskItems.Where(Function(s) roomStoryTasks.LoadedTaskIds.Contains(s.TaskUID) AndAlso Not roomStoryTasks.NewTasks.Select(Function(t) t.TaskUID).Contains(s.TaskUID)).Select(Function(s) s.TaskUID).ToList
            _taskItems.RemoveAll(Function(s) roomStoryTasks.NotLoadedTasKIds.Contains(s.TaskUID))
            _contentItems.RemoveAll(Function(s) s.Type = ContentTyp.Task AndAlso roomStoryTasks.NotLoadedTasKIds.Contains(s.Id))
            Dim newTasks As New List(Of TaskData)(roomStoryTasks.NewTasks.Where(Function(s) Not roomStoryTasks.LoadedTaskIds.Contains(s.TaskUID)))
            _taskItems.AddRange(newTasks)
            _contentItems.AddRange(newTasks.Select(Function(s) TaskContentItem.Create(s)))
            RefreshParents()
            HasChanges = True
            OnSaveChanges()
        End Sub

        Public ReadOnly Property CanOpenTask As Boolean
            Get
                Return CType(_commands, IEditTaskCommandComponent)?.GetEditTaskCommand(Nothing) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' EditTask reports success as a Boolean; only then is the task reread and copied into the
        ''' existing TaskData, followed by a notification of Task listeners.
        ''' </summary>
        Public Sub OpenTask()
            If Not CanOpenTask Then Return
            If Not CType(_commands, IEditTaskCommandComponent).GetEditTaskCommand(Nothing).EditTask(_selectedItem.Id, Nothing, TaskArten.Planended) Then Return
            Dim loadedTask = _dataComponents.Tasks.GetTask(_selectedItem.Id)
            If loadedTask Is Nothing Then Return
            CType(_selectedItem, TaskContentItem).Task.CopyFrom(loadedTask)
            'Notify Content Changed
            For Each content In _contentChangedNotifier?.Where(Function(s) s.Key = ContentTyp.Task)
                content.Value?.OnContentChanged()
            Next
        End Sub


        ''' <summary>
        ''' Dispatches to the removal for the selected item's type; each one also checks the type
        ''' itself, so it can be called directly.
        ''' </summary>
        Public Sub RemoveItem()
            If Not IsItemSelected Then Return
            Select Case _selectedItem.Type
                Case ContentTyp.Goal
                    RemoveGoal()
                Case ContentTyp.Task
                    RemoveTask()
                Case ContentTyp.UserStory
                    RemoveUserStory()
                Case ContentTyp.Chapter
                    RemoveChapter()
            End Select
        End Sub
        ''' <summary>
        ''' Deletes the goal through the data components, then removes it from the goal list and the
        ''' content collection and starts the auto-save; its child items stay in the collection.
        ''' </summary>
        Public Sub RemoveGoal()
            If Not IsItemSelected OrElse _selectedItem.Type <> ContentTyp.Goal Then Return
            Dim item = CType(_selectedItem, GoalContentItem)
            _dataComponents.Goals.Delete(item.Goal)
            _goalItems.Remove(item.Goal)
            _contentItems.Remove(_selectedItem)
            HasChanges = True
            OnSaveChanges()
        End Sub
        ''' <summary>
        ''' Same sequence as RemoveGoal, for chapters.
        ''' </summary>
        Public Sub RemoveChapter()
            If Not IsItemSelected OrElse _selectedItem.Type <> ContentTyp.Chapter Then Return
            Dim item = CType(_selectedItem, ChapterContentItem)
            _dataComponents.Chapters.Delete(item.Chapter)
            _chapterItems.Remove(item.Chapter)
            _contentItems.Remove(_selectedItem)
            HasChanges = True
            OnSaveChanges()
        End Sub
        ''' <summary>
        ''' Same sequence as RemoveGoal, for user stories.
        ''' </summary>
        Public Sub RemoveUserStory()
            If Not IsItemSelected OrElse _selectedItem.Type <> ContentTyp.UserStory Then Return
            Dim item = CType(_selectedItem, UserStoryContentItem)
            _dataComponents.UserStories.Delete(item.UserStory)
            _storyItems.Remove(item.UserStory)
            _contentItems.Remove(_selectedItem)
            HasChanges = True
            OnSaveChanges()
        End Sub
        ''' <summary>
        ''' Same sequence as RemoveGoal, for tasks.
        ''' </summary>
        Public Sub RemoveTask()
            If Not IsItemSelected OrElse _selectedItem.Type <> ContentTyp.Task Then Return
            Dim item = CType(_selectedItem, TaskContentItem)
            _dataComponents.Tasks.Delete(item.Task)
            _taskItems.Remove(item.Task)
            _contentItems.Remove(_selectedItem)
            HasChanges = True
            OnSaveChanges()
        End Sub

#End Region

        ''' <summary>
        ''' Carries everything built on the background task back to LoadContentItemsAsync, which
        ''' assigns the properties together after the await.
        ''' </summary>
        Private Class ContentItemsLoadingResult
            Public Property ContentItems As ObservableCollection(Of ContentItem)
            Public Property Goals As IEnumerable(Of Goal)
            Public Property Chapters As IEnumerable(Of Chapter)
            Public Property Stories As IEnumerable(Of UserStory)
            Public Property Tasks As IEnumerable(Of TaskData)
        End Class

        ''' <summary>
        ''' Async Sub because it is an event handler. A Nothing roadmap is ignored and the previous
        ''' content stays. The roadmap is stored before loading starts, so the create actions
        ''' already use it while the load runs.
        ''' </summary>
        Public Async Sub HandleSelectedRoadmapChanged(sender As Object, roadmap As Roadmap)
            If roadmap Is Nothing Then Return
            _selectedRoadmap = roadmap

            Await LoadContentItemsAsync(roadmap.Id)
        End Sub

        ''' <summary>
        ''' Async Sub, so callers cannot await it; it reloads the stored roadmap and does nothing
        ''' until one has been selected.
        ''' </summary>
        Public Async Sub TryLoadContentItemsAsync()
            If _selectedRoadmap Is Nothing Then Return
            Await LoadContentItemsAsync(_selectedRoadmap.Id)
        End Sub

        ''' <summary>
        ''' Load generation counter; only the most recently started load may apply its result.
        ''' </summary>
        Private _loadVersion As Integer

        ''' <summary>
        ''' Each call takes a new version number, and a result that returns after a newer call
        ''' started is discarded. Example: load A starts as 1, load B starts as 2, and A finishes
        ''' first; since 1 differs from 2, A's data is dropped. BusyOperations is decremented in
        ''' Finally, so discarded and failed loads also release it.
        ''' </summary>
        Public Async Function LoadContentItemsAsync(roadmapId As Guid) As Task
            _loadVersion += 1
            Dim version = _loadVersion
            Try
                BusyOperations += 1
                ' Task.Factory.StartNew runs the fetching on the thread pool, and the Await
                ' resumes on the captured context before any bound property is assigned.
                Dim data = Await Task.Factory.StartNew(Function() GetContentItems(roadmapId))
                If version <> _loadVersion Then Return
                ' The typed lists are assigned before ContentItems, so they already hold the new
                ' data when ContentItemsChanged fires and the selection is rebuilt.
                Goals = data.Goals
                Chapters = data.Chapters
                Stories = data.Stories
                Tasks = data.Tasks
                ContentItems = data.ContentItems
            Catch ex As Exception
                ' Any load failure is reported through HandleException with the ErrorLoadingData
                ' text instead of being thrown out of the Async Sub callers.
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Function


        ''' <summary>
        ''' Requires a selected task. The command duplicates it on behalf of the current employment,
        ''' or Guid.Empty when there is none, and returns the copy, which is appended to both lists
        ''' and linked through RefreshParents.
        ''' </summary>
        Public Async Sub DuplicateTaskCommandAsync()
            If Not CanDuplicateTask Then Return
            Dim newTask = Await CType(_commands, ICreateTaskCommandComponent).GetCreateTaskCommand(Nothing)?.DuplicateTaskAnReturnAsync(If(GetUserEmploymentId(), Guid.Empty), _selectedItem.Id)
            If newTask IsNot Nothing Then
                _taskItems.Add(newTask)
                _contentItems.Add(New TaskContentItem(newTask))
                RefreshParents()
            End If
        End Sub


        ''' <summary>
        ''' Detaches only the collection and roadmap-change handlers attached by this class; the
        ''' current collection is the one that gets detached.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()
            If _contentItems IsNot Nothing Then RemoveHandler _contentItems.CollectionChanged, AddressOf OnContentItemsChanged
            If _notifySelectedRoadmapChanged IsNot Nothing Then RemoveHandler _notifySelectedRoadmapChanged.SelectedRoadmapChanged, AddressOf HandleSelectedRoadmapChanged
        End Sub
    End Class

End Namespace
