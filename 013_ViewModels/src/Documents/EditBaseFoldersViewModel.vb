' Backs an editor for base folders. LoadFoldersAsync reads the repository off the calling thread
' and assigns BaseFolders, which selects the first folder and recomputes duplicate numbers. Edits
' go through the Folder* properties and the Functions list; each edit marks the selected folder
' changed in the repository and sets HasUnsavedChanges. Functions is rebuilt on every selection
' change, and each item's IsSelectedChanged writes back into the folder's AssignedFunctions.
' SaveChangesAsync saves through the repository, then resets HasUnsavedChanges, which clears the
' repository's change tracking.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Models.Documents
Imports ViewModels.Documents.EditBaseFolders
Imports ViewModels.Services
Imports ViewModels.IO.Commands
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Documents

  Public Class EditBaseFoldersViewModel
    Inherits ViewModelBase

#Region "Fields"

    Private _repository As IBaseFoldersRepository
    Private _exceptionHandler As IExceptionHandler
    Private _enumNamesService As IEnumNamesService

    ''' <summary>
    ''' Starts as an empty collection, so CreateNewFolder and the duplicate check work before any
    ''' load.
    ''' </summary>
    Private _baseFolders As ObservableCollection(Of BaseFolder) = New ObservableCollection(Of BaseFolder)

    Private _selectedBaseFolder As BaseFolder

    Private _functions As IList(Of BaseFolderFunctionAssignment)

    Private _selectFileCommand As IGetFilePathCommand

    ''' <summary>
    ''' Holds every folder number used more than once, as of the last SetDuplicatedIds call.
    ''' </summary>
    Private _duplicatedIds As HashSet(Of Integer) = New HashSet(Of Integer)()
    Private _hasUnsavedChanges As Boolean = False
#End Region

#Region "Ctor"

    ''' <summary>
    ''' Only the repository is required; the exception handler and the enum names service are used
    ''' with null-conditional calls. Without a file command, CanSetDefaultPath stays False.
    ''' </summary>
    Public Sub New(repository As IBaseFoldersRepository, exceptionHandler As IExceptionHandler, enumNamesService As IEnumNamesService, Optional getFileCommand As IGetFilePathCommand = Nothing)
      If repository Is Nothing Then
        Throw New ArgumentNullException(paramName:=NameOf(repository))
      End If

      _repository = repository
      _exceptionHandler = exceptionHandler
      _enumNamesService = enumNamesService

      _selectFileCommand = getFileCommand

    End Sub

#End Region

#Region "Properties"

    Public Property BaseFolders As ObservableCollection(Of BaseFolder)
      Get
        Return _baseFolders
      End Get
      Set
        If Not Object.Equals(_baseFolders, Value) Then
          ' A Nothing value is replaced by an empty collection, so later code can use _baseFolders
          ' without a null check. Selecting the first folder then rebuilds Functions, and
          ' duplicates are recomputed for the new list.
          _baseFolders = If(Value, New ObservableCollection(Of BaseFolder))
          OnPropertyChanged()

          SelectedBaseFolder = _baseFolders.FirstOrDefault()

          SetDuplicatedIds()
        End If
      End Set
    End Property

    Public Property SelectedBaseFolder() As BaseFolder
      Get
        Return _selectedBaseFolder
      End Get
      Set
        If Not Object.Equals(_selectedBaseFolder, Value) Then
          _selectedBaseFolder = Value
          OnPropertyChanged()

          ' These properties read through _selectedBaseFolder, so the view is told to re-read them
          ' whenever the selection changes.
          OnPropertyChanged(NameOf(FolderDefaultPath))
          OnPropertyChanged(NameOf(FolderName))
          OnPropertyChanged(NameOf(FolderNumber))
          OnPropertyChanged(NameOf(CanDeleteFolder))
          OnPropertyChanged(NameOf(CanSetDefaultPath))

          OnPropertyChanged(NameOf(IsFolderSelected))

          SetFunctions()
        End If
      End Set
    End Property


    Public Property FolderDefaultPath As String
      Get
        Return _selectedBaseFolder?.DefaultPath
      End Get
      Set
        If _selectedBaseFolder IsNot Nothing AndAlso Not String.Equals(_selectedBaseFolder.DefaultPath, Value) Then
          _selectedBaseFolder.DefaultPath = Value
          OnBaseFolderChanged()
        End If
      End Set
    End Property

    Public Property FolderName As String
      Get
        Return _selectedBaseFolder?.Name
      End Get
      Set
        ' The value is passed through GetCuttedString with a limit of 100 first, so both the
        ' comparison and the stored name use its result.
        Value = GetCuttedString(Value, 100)
        If _selectedBaseFolder IsNot Nothing AndAlso Not String.Equals(_selectedBaseFolder.Name, Value) Then
          _selectedBaseFolder.Name = Value
          OnBaseFolderChanged()
        End If
      End Set
    End Property

    Public Property FolderNumber As Integer
      Get
        Return If(_selectedBaseFolder?.Number, 0)
      End Get
      Set
        ' Zero and negative numbers are ignored. A real change recomputes duplicates, so
        ' IsDuplicateId reflects the new number at once.
        If _selectedBaseFolder IsNot Nothing AndAlso Value > 0 AndAlso _selectedBaseFolder.Number <> Value Then
          _selectedBaseFolder.Number = Value
          OnBaseFolderChanged()
          SetDuplicatedIds()
        End If
      End Set
    End Property

    Public ReadOnly Property IsFolderSelected As Boolean
      Get
        Return _selectedBaseFolder IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the calling property, so a change made in the FolderName setter
    ''' raises PropertyChanged for FolderName.
    ''' </summary>
    Private Sub OnBaseFolderChanged(<CallerMemberName> Optional propertyName As String = Nothing)
      _repository.MarkAsChanged(_selectedBaseFolder)
      OnPropertyChanged(propertyName)
      HasUnsavedChanges = True
    End Sub

    Public Property Functions As IList(Of BaseFolderFunctionAssignment)
      Get
        Return _functions
      End Get
      Private Set
        If Not Object.Equals(_functions, Value) Then

          ' Handlers are detached from the old items before new ones are attached. This keeps an
          ' outdated list from writing selections into the newly selected folder.
          If _functions IsNot Nothing Then
            For Each func In _functions
              RemoveHandler func.IsSelectedChanged, AddressOf FunctionAssignment_IsSelectedChanged
            Next
          End If

          If Value IsNot Nothing Then
            For Each func In Value
              AddHandler func.IsSelectedChanged, AddressOf FunctionAssignment_IsSelectedChanged
            Next
          End If

          _functions = Value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private Sub FunctionAssignment_IsSelectedChanged(sender As BaseFolderFunctionAssignment)
      ' The list is created on the first toggle, because a folder may come without any assigned
      ' functions.
      If _selectedBaseFolder.AssignedFunctions Is Nothing Then
        _selectedBaseFolder.AssignedFunctions = New List(Of BasisordnerFunktionen)

      End If

      If sender.IsSelected Then
        _selectedBaseFolder.AssignedFunctions.Add(sender.[Function])
      Else
        _selectedBaseFolder.AssignedFunctions.Remove(sender.[Function])
      End If

      _repository.MarkAsChanged(_selectedBaseFolder)
      HasUnsavedChanges = True

    End Sub

    ''' <summary>
    ''' Each item's IsSelected is set in its initializer before the Functions setter attaches
    ''' handlers. Building the list therefore writes nothing back and does not mark the folder
    ''' changed. A missing AssignedFunctions list counts as not selected. Items are sorted by the
    ''' service's display name, and that name is Nothing when no service was given.
    ''' </summary>
    Private Sub SetFunctions()
      If _selectedBaseFolder Is Nothing Then
        Functions = Nothing
      Else
        Functions = [Enum].GetValues(GetType(BasisordnerFunktionen)) _
          .Cast(Of Object) _
          .Select(Function(x) New With {x, .value = CType(x, BasisordnerFunktionen)}) _
          .Select(Function(a) New BaseFolderFunctionAssignment With {
                                                   .[Function] = a.value,
                                                   .IsSelected = If(_selectedBaseFolder.AssignedFunctions?.Contains(a.value), False),
                                                   .Name = _enumNamesService?.GetName(a.value)
                                                   }) _
          .OrderBy(Function(x) x.Name) _
          .ToList()
      End If

    End Sub

#End Region

#Region "public Commands"

    Public ReadOnly Property CanCreateFolder As Boolean
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property CanDeleteFolder As Boolean
      Get
        Return _selectedBaseFolder IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property CanSetDefaultPath As Boolean
      Get
        Return _selectedBaseFolder IsNot Nothing AndAlso _selectFileCommand IsNot Nothing
      End Get
    End Property

    Public Sub CreateNewFolder()
      ' Takes the highest existing number plus one. With numbers 3 and 7 the new folder gets 8,
      ' and an empty list gives 1, so a new folder never duplicates a number.
      Dim nextNumber As Integer = If(_baseFolders.Count <> 0, _baseFolders.Max(Function(x) x.Number) + 1, 1)
      Dim newFolder = New BaseFolder With {
        .BaseFolderUID = Guid.NewGuid(),
        .Name = "Neuer Basisordner",
        .Number = nextNumber
      }
      _repository.Add(newFolder)
      _baseFolders.Add(newFolder)
      SelectedBaseFolder = newFolder

      HasUnsavedChanges = True
    End Sub

    Public Sub DeleteSelectedFolder()
      If CanDeleteFolder Then
        ' The folder is removed from the repository and the list before duplicates are recomputed.
        ' Only then does selection move to the first remaining folder, or to Nothing if none
        ' remain.
        _repository.Delete(_selectedBaseFolder)
        _baseFolders.Remove(_selectedBaseFolder)
        SetDuplicatedIds()

        SelectedBaseFolder = _baseFolders.FirstOrDefault()

        HasUnsavedChanges = True
      End If
    End Sub

    Public Sub SetDefaultFolder()
      If CanSetDefaultPath Then
        ' A null or blank path is ignored. Otherwise the value goes through FolderDefaultPath, so
        ' the folder is marked changed as for any manual edit.
        Dim newFolder As String = _selectFileCommand.GetFolderPath()

        If Not String.IsNullOrWhiteSpace(newFolder) Then
          FolderDefaultPath = newFolder
        End If

      End If
    End Sub

#End Region

#Region "public Methods"

    Public Function IsDuplicateId(id As Integer) As Boolean
      Return _duplicatedIds.Contains(id)
    End Function

#End Region

#Region "private Methods"

    Private Sub SetDuplicatedIds()
      _duplicatedIds.Clear()

      If _baseFolders IsNot Nothing Then

        ' Groups folders by number and keeps each number that occurs more than once. For numbers
        ' 1, 2, 2 and 5 the set becomes {2}.
        _duplicatedIds = New HashSet(Of Integer)(_baseFolders _
          .GroupBy(Function(x) x.Number, Function(Number, a) New With {
                   .Number = Number,
                   .Count = a.Count()
                   }) _
          .Where(Function(a) a.Count > 1) _
          .Select(Function(a) a.Number))
      End If

    End Sub

#End Region

#Region "IBaseFolderAccess implementation"

    Private Function GetFolders() As ObservableCollection(Of BaseFolder)
      ' Sorted by number, then by name, so folders that share a number keep a stable order.
      Dim folders = _repository _
        .GetFolders() _
        .OrderBy(Function(x) x.Number) _
        .ThenBy(Function(x) x.Name)
      Return New ObservableCollection(Of BaseFolder)(folders)
    End Function

#End Region

#Region "IDatabaseAccess"

    Public Property HasUnsavedChanges As Boolean
      Get
        Return _hasUnsavedChanges
      End Get
      Set
        If _hasUnsavedChanges <> Value Then
          _hasUnsavedChanges = Value
          ' Resetting to False also clears the repository's change tracking, so only set it after
          ' a successful save or when changes are meant to be discarded.
          If Not Value Then
            _repository.ClearChanges()
          End If
          OnPropertyChanged()
        End If
      End Set
    End Property

#End Region

    Public Async Function LoadFoldersAsync() As Task
      Try
        IsBusy = True
        ' Assigning through the BaseFolders property selects the first folder and recomputes
        ' duplicate numbers. A failure goes to the exception handler, if there is one, and the
        ' previous folders stay in place.
        BaseFolders = Await Task.Factory.StartNew(Function() GetFolders())

      Catch ex As Exception
        _exceptionHandler?.HandleException("Fehler beim Laden der Basisordner", ex, "LoadFoldersAsync")
      Finally
        IsBusy = False
      End Try

    End Function

    Public Async Function SaveChangesAsync() As Task
      Try
        IsBusy = True
        Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
        ' This runs only when the save did not throw. After a failed save HasUnsavedChanges stays
        ' True and the tracked changes are kept for another attempt.
        HasUnsavedChanges = False
      Catch ex As Exception
        _exceptionHandler?.HandleException("Fehler beim Speichern der Basisordner", ex, "SaveChangesAsync")
      Finally
        IsBusy = False
      End Try

    End Function

  End Class

End Namespace
