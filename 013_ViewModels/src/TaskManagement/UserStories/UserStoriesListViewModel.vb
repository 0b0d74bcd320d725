' Holds a list of user stories loaded through a data component system, tracks which story is
' selected, and raises events when either changes. Loading runs on a background task and replaces
' the whole collection through the Stories setter. That setter moves collection-change handling to
' the new collection, raises StoriesChanged and selects the first story. The last loading function
' passed in is remembered, so toggling LoadAll or calling TryLoadStoriesAsync reloads with it;
' with LoadAll set, every story is fetched instead. BusyOperations counts each running load, and
' load errors go to HandleException.
Imports Models.Common.Collections
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace TaskManagement.UserStories
    Public Class UserStoriesListViewModel
        Inherits AutoSaveViewModelBase

        Private ReadOnly _dataComponents As IUserStoryDataComponentSystem

        Public Sub New(dataComponents As IUserStoryDataComponentSystem, Optional services As IServicesFactory = Nothing)
            _dataComponents = ArgumentNull(dataComponents, Nothing, ".ctor")
            SetServices(services)
        End Sub

        Public Event StoriesChanged(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Also used as the CollectionChanged handler, so its optional parameters are ignored and
        ''' the event always reports this view model as sender with empty EventArgs.
        ''' </summary>
        Private Sub OnStoriesChanged(
            Optional sender As Object = Nothing,
            Optional e As EventArgs = Nothing)

            RaiseEvent StoriesChanged(Me, New EventArgs())
        End Sub

        Private _stories As New ObservableCollection(Of UserStory)

        Public Property Stories As ObservableCollection(Of UserStory)
            Get
                Return _stories
            End Get
            Set
                If Equals(_stories, Value) Then
                    Return
                End If
                ' The handler is detached from the old collection first so that a replaced
                ' collection no longer raises StoriesChanged.
                If _stories IsNot Nothing Then
                    RemoveHandler _stories.CollectionChanged, AddressOf OnStoriesChanged
                End If
                _stories = Value
                OnPropertyChanged(NameOf(Stories))

                If _stories IsNot Nothing Then
                    AddHandler _stories.CollectionChanged, AddressOf OnStoriesChanged
                End If

                OnStoriesChanged()

                ' Each newly assigned collection selects its first story, or Nothing when the
                ' collection is empty or Nothing.
                SelectedStory = _stories?.FirstOrDefault
            End Set
        End Property
        Public Sub Clear()
            ' Clearing in place keeps the same collection, so StoriesChanged fires through
            ' CollectionChanged but SelectedStory is left unchanged.
            Stories?.Clear()
        End Sub

        Public Event SelectedStoryChanged(sender As Object, story As UserStory)

        Private Sub OnSelectedStoryChanged(story As UserStory)
            RaiseEvent SelectedStoryChanged(Me, story)
        End Sub

        Private _selectedStory As UserStory

        Public Property SelectedStory As UserStory
            Get
                Return _selectedStory
            End Get
            Set
                If Equals(_selectedStory, Value) Then
                    Return
                End If

                _selectedStory = Value
                OnPropertyChanged(NameOf(SelectedStory))
                ' IsStorySelected is derived from the selection, so its change notice must be
                ' raised here too.
                OnPropertyChanged(NameOf(IsStorySelected))
                OnSelectedStoryChanged(Value)
            End Set
        End Property
        Public ReadOnly Property IsStorySelected As Boolean
            Get
                Return _selectedStory IsNot Nothing
            End Get
        End Property

        Private _loadAll As Boolean = False

        Public Property LoadAll As Boolean
            Get
                Return _loadAll
            End Get
            Set(value As Boolean)
                If _loadAll = value Then
                    Return
                End If
                _loadAll = value
                OnPropertyChanged(NameOf(LoadAll))
                ' Switching LoadAll reloads at once, either every story or through the remembered
                ' loading function.
                TryLoadStoriesAsync()
            End Set
        End Property

        Private _loadingFunc As Func(Of IUserStoryDataComponent, IList(Of UserStory))

        ''' <summary>
        ''' Being an Async Sub, callers cannot await it; exceptions during the load are caught and
        ''' handled inside LoadStoriesAsync.
        ''' </summary>
        Public Async Sub TryLoadStoriesAsync()
            Await LoadStoriesAsync(_loadingFunc)
        End Sub

        Public Async Function LoadStoriesAsync(loadingFunc As Func(Of IUserStoryDataComponent, IList(Of UserStory))) As Task
            Try
                BusyOperations += 1
                Dim loadedStories As IList(Of UserStory)
                ' In LoadAll mode the passed function is neither called nor stored, so the
                ' previous one is kept for when LoadAll is turned off.
                If _loadAll Then
                    loadedStories = Await Task.Factory.StartNew(
                        Function() _dataComponents.UserStories.GetUserStories()
                    )
                Else
                    _loadingFunc = loadingFunc
                    loadedStories = Await Task.Factory.StartNew(
                        Function() loadingFunc?.Invoke(_dataComponents)
                    )
                End If
                Me.Stories = New ObservableCollection(Of UserStory)(loadedStories)
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingUserStory)
            Finally
                ' Decremented in Finally so a failed load still ends its busy count.
                BusyOperations -= 1
            End Try
        End Function

    End Class
End Namespace
