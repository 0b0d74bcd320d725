' Keeps a task list in step with the selected roadmap content item. The constructor subscribes to
' the selection source. On each change, FillTaskItems walks the item's subtree depth first and
' collects the ids of nodes of Task type. It then replaces TaskItems with the matching tasks from
' the roadmap contents, which raises both PropertyChanged and TaskItemsChanged.
Imports Models.Common.Collections
Imports Models.Roadmaps.Chapters
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement

Namespace Roadmaps.Lists
Partial Public Class RoadmapTasksListViewModel 
    Inherits ViewModelBase

    Private _selectedRoadmapContent As INotifySelectedRoadmapContentChanged
    Private _roadmapContents As INotifyRoadmapContentChanged

    ''' <summary>
    ''' Only the selection source is subscribed to; roadmapContents is read again on every selection
    ''' change, so its current Tasks are used each time.
    ''' </summary>
    Public Sub New(ByVal roadmapContents As INotifyRoadmapContentChanged, ByVal selectedRoadmapContentChanged As INotifySelectedRoadmapContentChanged, Optional ByVal services As Services.IServicesFactory = Nothing)

        ServicesFactory = services
        _roadmapContents = roadmapContents
        _selectedRoadmapContent = selectedRoadmapContentChanged
        AddHandler _selectedRoadmapContent.SelectedContentItemChanged, AddressOf HandleSelectedRoadmapContentChanged

    End Sub

#Region "Events"

    Public Event TaskItemsChanged(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub OnTaskItemsChanged()

        RaiseEvent TaskItemsChanged(Me, New EventArgs()) 

    End Sub

#End Region

#Region "Properties"

    Private _taskItems As ObservableCollection(Of TaskData) = New ObservableCollection(Of TaskData)
    Public Property TaskItems As ObservableCollection(Of TaskData) 
        Get 

            Return _taskItems 

        End Get
        Set( value As ObservableCollection(Of TaskData) )

            ' Equals compares the collection instances, and FillTaskItems always assigns a new
            ' one, so every fill raises both notifications even when the tasks are the same.
            If Equals( _taskItems, value ) Then Return

            _taskItems = value
            OnPropertyChanged("TaskItems")
            OnTaskItemsChanged

        End Set
    End Property

    Private _selectedTask As TaskData
    Public Property SelectedTask As TaskData
        Get 

            Return _selectedTask 

        End Get
        Set( value As TaskData )

            If Equals( _selectedTask, value ) Then Return

            _selectedTask = value
            OnPropertyChanged("SelectedTask")

        End Set
    End Property

#End Region

#Region "Event Handlers"
    Private Sub HandleSelectedRoadmapContentChanged( ByVal sender As Object, ByVal item As ContentItem )

        FillTaskItems(item)

    End Sub

    Private Sub FillTaskItems(ByVal item As ContentItem)

        ' A null item, one with null SubItems, or a Task item returns without touching TaskItems,
        ' so the previous list stays shown.
        If Not ( item Is Nothing ) AndAlso Not ( item.SubItems Is Nothing ) AndAlso Not ( item.Type = ContentTyp.Task ) Then

            Dim items = New List(Of ContentItem)

            ' Example: SubItems A (Task) and B (not a task), where B has a Task child C, give
            ' items A, B, C, so the ids are those of A and C.
            For Each subItem As ContentItem In item.SubItems
                items.Add(subItem)
                FillSubItems(subItem, items)
            Next

            Dim taskItemIds = items.Where(Function(s) s.Type = ContentTyp.Task).Select(Function(s) s.Id)
            ' Tasks are matched by TaskUID against content ids; if the contents or their Tasks are
            ' null, the list becomes empty instead of failing.
            TaskItems = New ObservableCollection(Of Models.TaskManagement.TaskData)( If(_roadmapContents?.Tasks?.Where(Function(s) taskItemIds.Contains(s.TaskUID)), Enumerable.Empty(Of Models.TaskManagement.TaskData)()) )

        End If

    End Sub

    Private Sub FillSubItems(ByVal item As ContentItem, ByRef items As List(Of ContentItem))

        If Not ( item Is Nothing ) AndAlso Not ( item.SubItems Is Nothing ) Then
            ' An empty SubItems list ends the recursion at this node; because items is the same
            ' list throughout, children are appended in depth-first order.
            If item.SubItems.Count = 0 Then Return

            For Each subItem As ContentItem In item.SubItems
                item = subItem
                items.Add(subItem)
                FillSubItems( item, items )
            Next

        End If

    End Sub

#End Region

End Class
End Namespace
