' Loads the current user's task folders off the UI thread and exposes them as a bindable list with
' one selected folder. LoadFoldersAsync runs GetFolders on a background task, which asks the
' repository for the folders of the employment id from the environment provider, sorts them and
' moves the folder without a project to the front. Assigning the result to Folders selects its
' first item, which raises property-change notifications and SelectedFolderChanged. BusyOperations
' stays raised for the whole load, and failures go to the exception handler when services were
' supplied.
Imports System.Collections.ObjectModel
Imports ExtensionMethods
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace TaskManagement.Folders
    Partial Public Class FoldersListViewModel
        Inherits ViewModelBase

        Public Sub New(repository As ITaskFoldersRepository, Optional services As IServicesFactory = Nothing)
            ' Services may be Nothing; then GetFolders returns an empty list and load errors are
            ' not reported.
            _repository = Me.ArgumentNull(repository, NameOf(repository))
            _services = services
        End Sub

        Private _repository As ITaskFoldersRepository

        Private _services As IServicesFactory

        Public Shared ReadOnly Property EmptyFolderId As Guid = Guid.Parse("11111111-1111-1111-1111-111111111111")

        Protected _folders As New ObservableCollection(Of TaskFolder)

        Public Property Folders As ObservableCollection(Of TaskFolder)
            Get
                Return _folders
            End Get
            Set(value As ObservableCollection(Of TaskFolder))
                ' Setting the same collection again does nothing, so the current selection is
                ' kept.
                If Not Equals(_folders, value) Then
                    _folders = value
                    OnPropertyChanged(NameOf(Folders))
                    ' Each new list resets the selection to its first folder, or to Nothing when
                    ' the list is Nothing or empty.
                    SelectedFolder = If(value Is Nothing, Nothing, value.FirstOrDefault)
                End If
            End Set
        End Property

        Public Event SelectedFolderChanged(sender As Object, folder As TaskFolder)

        Protected Overridable Sub OnSelectedFolderChanged(folder As TaskFolder)
            RaiseEvent SelectedFolderChanged(Me, folder)
        End Sub

        Protected _selectedFolder As TaskFolder

        Public Property SelectedFolder As TaskFolder
            Get
                Return _selectedFolder
            End Get
            Set(value As TaskFolder)
                If Not Equals(_selectedFolder, value) Then
                    _selectedFolder = value
                    OnPropertyChanged(NameOf(SelectedFolder))
                    ' IsFolderSelected is derived from _selectedFolder, so it needs its own
                    ' notification.
                    OnPropertyChanged(NameOf(IsFolderSelected))
                    OnSelectedFolderChanged(value)
                End If
            End Set
        End Property

        Public ReadOnly Property IsFolderSelected As Boolean
            Get
                Return _selectedFolder IsNot Nothing
            End Get
        End Property

        Private Function GetFolders() As ObservableCollection(Of TaskFolder)
            ' A missing service, provider or id gives Nothing here, which yields an empty
            ' collection.
            Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
            If employmentId Is Nothing Then
                Return New ObservableCollection(Of TaskFolder)
            End If

            Dim folders = _repository.GetEmploymentFolders(employmentId.Value).
                OrderBy(Function(s) s.SortId).
                ThenBy(Function(s) s.IdPrefix).
                ThenBy(Function(s) s.Id).
                ThenBy(Function(s) s.IdPrefix).ToList()

            ' The first folder with an empty ProjectUID gets EmptyFolderId and moves to index 0,
            ' so a sorted [A, B, E] becomes [E, A, B].
            Dim emptyFolder = folders.FirstOrDefault(Function(s) s.ProjectUID = Guid.Empty)
            If emptyFolder IsNot Nothing Then
                emptyFolder.ProjectUID = EmptyFolderId
                folders.Remove(emptyFolder)
                folders.Insert(0, emptyFolder)
            End If

            Return New ObservableCollection(Of TaskFolder)(folders)
        End Function

        Public Async Function LoadFoldersAsync() As Threading.Tasks.Task
            Try
                ' The decrement sits in Finally, so the counter stays balanced even when loading
                ' fails.
                BusyOperations += 1
                Folders = Await Threading.Tasks.Task.Factory.StartNew(Function() GetFolders())
            Catch ex As Exception
                _services?.GetExceptionHandler()?.
                    HandleException(_services?.GetLocalizationService()?.ErrorLoadingFolders, ex,
                                    NameOf(LoadFoldersAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function
    End Class
End Namespace
