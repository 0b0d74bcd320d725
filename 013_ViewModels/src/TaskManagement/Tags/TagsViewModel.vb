' Shows the tags attached to one task, tracks which tag is selected, and lets the user add, edit
' or remove tags through a repository and an optional command object. LoadTags(taskId) has to run
' first, because it stores the task id that every editing action checks and replaces the tag
' collection with the result of a background repository call. Adding and removing write to the
' repository, set HasChanges, call the inherited save routine and then select the last tag in the
' list.
Imports Models.TaskManagement.Tags
Imports Models.Common.Collections
Imports ViewModels.Services

Namespace TaskManagement.Tags
Public Class TagsViewModel
    Inherits AutoSaveViewModelBase
    Private ReadOnly _repository As ITagsRepository
    Private ReadOnly _tagsCommand As ITagsCommand

    ''' <summary>
    ''' Without a tag command, CanEditAddTags stays false, so EditTagsAsync and AddTagsAsync return
    ''' without doing anything.
    ''' </summary>
    Public Sub New(ByVal repository As ITagsRepository, Optional ByVal services As IServicesFactory = Nothing, Optional ByVal tagsCommand As ITagsCommand = Nothing)
        _repository = ArgumentNull(repository, Nothing, ".ctor")
        SetServices(services)
        _tagsCommand = tagsCommand
    End Sub

    Public Event SelectedTagChanged(ByVal sender As Object, ByVal tag As Tag)
    Private Sub OnSelectedTagChanged(ByVal tag As Tag)
        RaiseEvent SelectedTagChanged(Me, tag)
    End Sub

    Private _tags As New ObservableCollection(Of Tag)()
    Public Property Tags As ObservableCollection(Of Tag)
        Get
            Return _tags
        End Get
        Set(value As ObservableCollection(Of Tag))
            If Not Equals(_tags, value) Then
                _tags = value
                OnPropertyChanged(NameOf(Tags))
                ' Replacing the collection selects its first tag, or nothing when the new
                ' collection is Nothing or empty, so SelectedTagChanged can fire here.
                SelectedTag = If(value Is Nothing, Nothing, value.FirstOrDefault())
            End If
        End Set
    End Property

    Private _selectedTag As Tag
    Public Property SelectedTag As Tag
        Get
            Return _selectedTag
        End Get
        Set(value As Tag)
            If Not Equals(_selectedTag, value) Then
                _selectedTag = value
                OnPropertyChanged(NameOf(SelectedTag))
                ' IsTagSelected and CanRemoveTag are computed from the selection and have no
                ' setters, so their change notices are raised from this setter.
                OnPropertyChanged(NameOf(IsTagSelected))
                OnPropertyChanged(NameOf(CanRemoveTag))
                OnSelectedTagChanged(value)
            End If
        End Set
    End Property

    Public  ReadOnly Property IsTagSelected() As Boolean
        Get
            Return _selectedTag IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CanEditAddTags() As Boolean
        Get
            Return _tagsCommand IsNot Nothing AndAlso _taskId.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Only LoadTags sets this; until then it is Nothing, which disables removing, editing and
    ''' adding.
    ''' </summary>
    Private _taskId As Guid?
    Public ReadOnly Property CanRemoveTag() As Boolean
        Get
            Return IsTagSelected AndAlso _taskId.HasValue
        End Get
    End Property

    Public Sub RemoveSelectedTag()
        If Not CanRemoveTag Then
            Return
        End If

        _repository.DeleteTaskTag(_selectedTag, _taskId.Value)
        _tags.Remove(_selectedTag)
        HasChanges = True
        OnSaveChanges()
        ' Removing the only tag leaves the list empty, so the selection becomes Nothing and
        ' CanRemoveTag turns false.
        SelectedTag = _tags.LastOrDefault()
    End Sub

    Public Async Function LoadTags(ByVal taskId As Guid) As Task
        Try
            ' BusyOperations is a counter, so overlapping loads keep the view busy until the last
            ' one finishes; the Finally block decrements it on both success and error.
            BusyOperations += 1
            LNS_StartLoading(Function(s) s.ReportProgressLoadingTags)
            _taskId = taskId

            Await LoadTags()
            ' Both flags depend on the task id that was just stored, so bound controls are
            ' refreshed once the load completes.
            OnPropertyChanged(NameOf(CanEditAddTags))
            OnPropertyChanged(NameOf(CanRemoveTag))
        Catch e As Exception
            HandleException(e, Function(s) s.ErrorLoadingTags)
        Finally
            BusyOperations -= 1
            LNS_EndLoading()
        End Try
    End Function

    Private Async Function LoadTags() As Task
        If Not _taskId.HasValue Then
            Return
        End If
        ' The repository call runs on a background task, and the result goes through the Tags
        ' setter, which also resets the selection.
        Dim loadedTags = Await Task.Factory.StartNew(Function() _repository.GetTaskTags(_taskId.Value))
        Me.Tags = New ObservableCollection(Of Tag)(loadedTags)
    End Function


    Public Async Function EditTagsAsync() As Task
        If Not CanEditAddTags
            Return
        End If

        ' Only a True result from EditTags triggers a full reload of the task's tags.
        Dim result = _tagsCommand.EditTags()
        If Not result
            Return
        End If

        Await LoadTags(_taskId.Value)
    End Function

    Public Async Function AddTagsAsync() As Task
        If Not CanEditAddTags Then
            Return
        End If

        ' The ids of tags already on the task are passed to GetTags, and the tags it returns are
        ' mapped to their TagUID values for the repository lookup.
        Dim selectedTagIds = _tags.Select(Function(s) s.Id)
        Dim selectedTags = _tagsCommand?.GetTags(selectedTagIds)?.Select(Function(s) s.TagUID)

        ' When the selection is Nothing or empty, the method ends without touching the repository
        ' or the change state.
        If selectedTags Is Nothing OrElse selectedTags.Count() <= 0 Then
            Return
        End If

        Dim addedTags = Await Task.Factory.StartNew(Function() _repository.GetTags(selectedTags))
        For Each newTag In addedTags
            _repository.AddTaskTag(newTag, _taskId.Value)
        Next
        ' Each tag is stored in the repository before being added to the local list, and
        ' afterwards the last added tag becomes the selection.
        _tags.AddRange(addedTags)
        HasChanges = True
        OnSaveChanges()
        SelectedTag = _tags.LastOrDefault()
    End Function
End Class
End Namespace
