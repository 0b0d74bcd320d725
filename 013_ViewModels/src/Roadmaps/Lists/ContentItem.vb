' Wraps chapters, goals and tasks in one node shape so they can be shown as a tree with shared
' ids, parent ids, sort keys and story points. Each concrete class forwards the abstract
' properties to the object it wraps, and SubItems is set from outside to attach child nodes. Point
' totals are computed on every read by summing the children recursively. Only TaskContentItem adds
' points of its own, sorting them into on hold, in work or completed by task state, so a chapter's
' or goal's totals are just the sums of what lies beneath it.
Imports HumanResourcesEnums
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.Roadmaps.Stories
Imports Models.TaskManagement
Namespace Roadmaps.Lists
	Public MustInherit Class ContentItem
		Public MustOverride ReadOnly Property Id As Guid
		Public MustOverride ReadOnly Property ParentId As Guid?
		Public MustOverride ReadOnly Property Name As String
		Public MustOverride ReadOnly Property Color As Integer
		Public MustOverride ReadOnly Property SortPrefix As String
		Public MustOverride ReadOnly Property SortId As String
		Public MustOverride ReadOnly Property GoalStep As String
		Public MustOverride ReadOnly Property Priority As Integer?
		Public MustOverride ReadOnly Property Type As ContentTyp

		Public Overridable ReadOnly Property PointsOnHold As Integer
			Get
				' Nothing has to be checked because Sum would throw on it, while an empty list
				' would sum to 0 anyway. Totals are recomputed on each read and walk the whole
				' subtree.
				If SubItems Is Nothing OrElse SubItems.Count = 0 Then Return 0

				Return SubItems.Sum(Function(s) s.PointsOnHold)
			End Get
		End Property

		Public Overridable ReadOnly Property PointsInWork As Integer
			Get
				If SubItems Is Nothing OrElse SubItems.Count = 0 Then Return 0

				Return SubItems.Sum(Function(s) s.PointsInWork)
			End Get
		End Property

		Public Overridable ReadOnly Property PointsCompleted As Integer
			Get
				If SubItems Is Nothing OrElse SubItems.Count = 0 Then Return 0

				Return SubItems.Sum(Function(s) s.PointsCompleted)
			End Get
		End Property
		Public MustOverride Property SubItems As IEnumerable(Of ContentItem)
	End Class
	Public Class ChapterContentItem
		Inherits ContentItem

#Region "Create"
		''' <summary>
		''' This is a thin factory over the constructor, so a Nothing chapter still throws
		''' ArgumentNullException.
		''' </summary>
		Public Shared Function Create(chapter As Chapter) As ChapterContentItem
			Return New ChapterContentItem(chapter)
		End Function
#End Region

#Region "Dependencies"
		Private _Chapter As Chapter
		Public ReadOnly Property Chapter As Chapter
			Get
				Return _Chapter
			End Get
		End Property
#End Region

#Region "New"
		Public Sub New(chapter As Chapter)
			If chapter Is Nothing Then Throw New ArgumentNullException(NameOf(chapter))

			_Chapter = chapter
		End Sub
#End Region

#Region "Overrides"
		Public Overrides ReadOnly Property Id As Guid
			Get
				Return Chapter.Id
			End Get
		End Property

		Public Overrides ReadOnly Property ParentId As Guid?
			Get
				' Falls back to the chapter's GoalId when ParentId is Nothing, so a top-level
				' chapter hangs under its goal.
				Return If(Chapter.ParentId, Chapter.GoalId)
			End Get
		End Property

		Public Overrides ReadOnly Property Name As String
			Get
				Return Chapter.Name
			End Get
		End Property

		Public Overrides ReadOnly Property Color As Integer
			Get
				Return Chapter.Color
			End Get
		End Property

		Public Overrides ReadOnly Property SortId As String
			Get
				' SortId is converted to text so that every node type can be sorted through the
				' same String property.
				Return Chapter.SortId.ToString()
			End Get
		End Property
		Public Overrides ReadOnly Property SortPrefix As String
			Get
				Return Chapter.Shortname
			End Get
		End Property
		Public Overrides ReadOnly Property GoalStep As String
			Get
				' Only goals carry a step; chapters report an empty string.
				Return String.Empty
			End Get
		End Property
		Public Overrides ReadOnly Property Priority As Integer?
			Get
				Return Chapter.Priority
			End Get
		End Property
		Public Overrides ReadOnly Property Type As ContentTyp
			Get
				Return ContentTyp.Chapter
			End Get
		End Property
		Private _subItems As IEnumerable(Of ContentItem)
		Public Overrides Property SubItems As IEnumerable(Of ContentItem)
			Get
				Return _subItems
			End Get
			Set(value As IEnumerable(Of ContentItem))
				' No change notice is raised here, and the check only skips reassigning the same
				' instance. Because point totals are not cached, setting this changes every later
				' total read from this node or its ancestors.
				If Not Object.Equals(_subItems, value) Then
					_subItems = value
				End If
			End Set
		End Property
#End Region
	End Class

	Public Class GoalContentItem
		Inherits ContentItem

#Region "Create"
		Public Shared Function Create(goal As Goal) As GoalContentItem
			Return New GoalContentItem(goal)
		End Function
#End Region

#Region "Dependencies"
		Private _Goal As Goal
		Public ReadOnly Property Goal As Goal
			Get
				Return _Goal
			End Get
		End Property
#End Region

#Region "New"
		''' <summary>
		''' Create and the constructor both reject Nothing, so every forwarded property can use Goal
		''' without checking it.
		''' </summary>
		Public Sub New(goal As Goal)
			If goal Is Nothing Then Throw New ArgumentNullException(NameOf(goal))

			_Goal = goal
		End Sub
#End Region

#Region "Overrides"
		Public Overrides ReadOnly Property Id As Guid
			Get
				Return Goal.Id
			End Get
		End Property

		Public Overrides ReadOnly Property ParentId As Guid?
			Get
				Return Goal.ParentId
			End Get
		End Property

		Public Overrides ReadOnly Property Name As String
			Get
				Return Goal.Name
			End Get
		End Property

		Public Overrides ReadOnly Property Color As Integer
			Get
				Return Goal.Color
			End Get
		End Property

		Public Overrides ReadOnly Property SortId As String
			Get
				Return Goal.SortId.ToString()
			End Get
		End Property
		Public Overrides ReadOnly Property SortPrefix As String
			Get
				Return Goal.Shortname
			End Get
		End Property
		Public Overrides ReadOnly Property GoalStep As String
			Get
				Return Goal.Step.ToString()
			End Get
		End Property
		Public Overrides ReadOnly Property Priority As Integer?
			Get
				Return Goal.Priority
			End Get
		End Property
		Public Overrides ReadOnly Property Type As ContentTyp
			Get
				Return ContentTyp.Goal
			End Get
		End Property
		Private _subItems As IEnumerable(Of ContentItem)
		Public Overrides Property SubItems As IEnumerable(Of ContentItem)
			Get
				Return _subItems
			End Get
			Set(value As IEnumerable(Of ContentItem))
				If Not Object.Equals(_subItems, value) Then
					_subItems = value
				End If
			End Set
		End Property
#End Region
	End Class

	Public Class TaskContentItem
		Inherits ContentItem

#Region "Create"
		Public Shared Function Create(task As TaskData) As TaskContentItem
			Return New TaskContentItem(task)
		End Function
#End Region

#Region "Dependencies"
		Private _Task As TaskData
		Public ReadOnly Property Task As TaskData
			Get
				Return _Task
			End Get
		End Property
#End Region

#Region "New"
		Public Sub New(task As TaskData)
			If task Is Nothing Then Throw New ArgumentNullException(NameOf(task))

			_Task = task
		End Sub
#End Region

#Region "Overrides"
		Public Overrides ReadOnly Property Id As Guid
			Get
				Return Task.TaskUID
			End Get
		End Property

		Public Overrides ReadOnly Property ParentId As Guid?
			Get
				' The parent is picked in a fixed order: an explicit parent task, then story,
				' chapter, goal and roadmap, so the most specific container wins, and Guid.Empty
				' counts as no parent task. Example: a task with ParentUID empty, no StoryId and
				' ChapterId C returns C even when GoalId is also set.
				If Task.ParentUID <> Guid.Empty Then Return Task.ParentUID
				If Task.StoryId.HasValue Then Return Task.StoryId
				If Task.ChapterId.HasValue Then Return Task.ChapterId
				If Task.GoalId.HasValue Then Return Task.GoalId
				If Task.RoadmapId.HasValue Then Return Task.RoadmapId
				Return Nothing
			End Get
		End Property

		Public Overrides ReadOnly Property Name As String
			Get
				Return Task.Name
			End Get
		End Property

		Public Overrides ReadOnly Property Color As Integer
			Get
				Return Task.Color
			End Get
		End Property

		Public Overrides ReadOnly Property SortId As String
			Get
				' An Id of 0 gives an empty string instead of "0".
				If Task.Id = 0 Then Return String.Empty

				Return Task.Id.ToString()
			End Get
		End Property
		Public Overrides ReadOnly Property SortPrefix As String
			Get
				Return Task.IdPrefix
			End Get
		End Property
		Public Overrides ReadOnly Property GoalStep As String
			Get
				Return String.Empty
			End Get
		End Property
		Public Overrides ReadOnly Property Priority As Integer?
			Get
				Return Task.Priority
			End Get
		End Property
		Public Overrides ReadOnly Property Type As ContentTyp
			Get
				Return ContentTyp.Task
			End Get
		End Property
		Private _subItems As IEnumerable(Of ContentItem)
		Public Overrides Property SubItems As IEnumerable(Of ContentItem)
			Get
				Return _subItems
			End Get
			Set(value As IEnumerable(Of ContentItem))
				If Not Object.Equals(_subItems, value) Then
					_subItems = value
				End If
			End Set
		End Property

		''' <summary>
		''' The two arrays have no state in common, so each task's own points land in exactly one of
		''' the three totals. Completed or Aborted go to completed, Planed or Standby go to in work,
		''' and any other state goes to on hold.
		''' </summary>
		Private Shared _completedStateTypes As AufgabenStatusInternals() = {AufgabenStatusInternals.Completed, AufgabenStatusInternals.Aborted}
		Private Shared _workingStateTypes As AufgabenStatusInternals() = {AufgabenStatusInternals.Planed, AufgabenStatusInternals.Standby}

#Region "PointsOnHold"
		Public Overrides ReadOnly Property PointsOnHold As Integer
			Get
				' Child points from MyBase are added to the task's own points. Example: a
				' Completed task worth 3 with a Standby child worth 5 reports 3 completed, 5 in
				' work and 0 on hold.
				Return MyBase.PointsOnHold + If(Not _completedStateTypes.Contains(Task.StateType) AndAlso
																											Not _workingStateTypes.Contains(Task.StateType),
																																	Task.GetPointValue(),
																																	0)
			End Get
		End Property
#End Region

#Region "PointsInWork"
		Public Overrides ReadOnly Property PointsInWork As Integer
			Get
				' Planed and Standby are counted as in work here, not as on hold.
				Return MyBase.PointsInWork + If(_workingStateTypes.Contains(Task.StateType),
																				Task.GetPointValue(),
																				0)
			End Get
		End Property
#End Region

#Region "PointsCompleted"
		Public Overrides ReadOnly Property PointsCompleted As Integer
			Get
				' Aborted tasks are counted together with Completed ones.
				Return MyBase.PointsCompleted + If(_completedStateTypes.Contains(Task.StateType),
																					 Task.GetPointValue(),
																						0)
			End Get
		End Property
#End Region
#End Region
	End Class

End Namespace
