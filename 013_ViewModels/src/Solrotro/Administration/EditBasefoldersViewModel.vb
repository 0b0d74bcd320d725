' Edits a list of base folders and keeps one of them selected. Property setters write into the
' selected folder, mark it as changed in the unit of work and start an auto-save. Choosing a
' folder rebuilds the selectable Functions list from that folder's assigned functions, and
' SetBasefolderFunctionsFromSelection writes the ticks back. Changes to functions and path, and
' adding or removing a folder, also push the whole collection through the save-to-environment
' command. The service and command factories are optional, and the null-conditional calls skip
' their work when they are Nothing.
Imports System.Runtime.CompilerServices
Imports ExtensionMethods
Imports Models.Common
Imports Models.Documents
Imports Models.Solrotro

Namespace Solrotro.Administration
    Public Class EditBasefoldersViewModel
        Inherits AutoSaveViewModelBase

        Private ReadOnly _repository As ISolrotroUnitOfWork
        Private ReadOnly _services As Services.IServicesFactory
        Private ReadOnly _commands As ISolrotroCommandFactory

        Public Sub New(repository As ISolrotroUnitOfWork, Optional services As Services.IServicesFactory = Nothing, Optional commands As ISolrotroCommandFactory = Nothing)
            _repository = repository
            _services = services
            _commands = commands
        End Sub

        Private _basefolders As New ObjectModel.ObservableCollection(Of BaseFolder)
        Public Property Basefolders As ObjectModel.ObservableCollection(Of BaseFolder)
            Get
                Return _basefolders
            End Get
            Set
                ' Replacing the collection selects its first item, or Nothing when the collection
                ' is empty, so the detail properties refresh with it. Assigning Nothing leaves the
                ' current selection in place.
                If Equals(_basefolders, Value) Then return
                _basefolders = Value
                OnPropertyChanged(NameOf(Basefolders))
                If Value IsNot Nothing Then SelectedBasefolder = Value.FirstOrDefault()
            End Set
        End Property

        Private _selectedBasefolder As BaseFolder
        Public Property SelectedBasefolder As BaseFolder
            Get
                Return _selectedBasefolder
            End Get
            Set
                ' Every detail property reads through _selectedBasefolder, so a new selection must
                ' raise a notification for each of them. SetFunctions runs before the Functions
                ' notification so that bindings see the rebuilt list.
                If Equals(_selectedBasefolder, Value) Then return
                _selectedBasefolder = Value
                OnPropertyChanged(NameOf(SelectedBasefolder))
                OnPropertyChanged(NameOf(IsBasefolderSelected))
                OnPropertyChanged(NameOf(BasefolderId))
                OnPropertyChanged(NameOf(BasefolderName))
                OnPropertyChanged(NameOf(BasefolderLocalPath))
                SetFunctions()
                OnPropertyChanged(NameOf(Functions))
            End Set
        End Property

        Public ReadOnly Property IsBasefolderSelected As Boolean
            Get
                Return _selectedBasefolder IsNot Nothing
            End Get
        End Property

        Public Property BasefolderId As Integer
            Get
                ' Returns 0 when nothing is selected. The setter ignores writes when nothing is
                ' selected and ignores unchanged values, so neither case marks the folder or
                ' triggers a save.
                Return If(_selectedBasefolder?.Number, 0)
            End Get
            Set
                If Not IsBasefolderSelected OrElse Equals(_selectedBasefolder.Number, Value) Then Return
                _selectedBasefolder.Number = Value
                OnBasefolderChanged()
            End Set
        End Property

        Public Property BasefolderName As String
            Get
                Return _selectedBasefolder?.Name
            End Get
            Set
                If Not IsBasefolderSelected OrElse Equals(_selectedBasefolder.Name, Value) Then Return
                _selectedBasefolder.Name = Value
                OnBasefolderChanged()
            End Set
        End Property

        Public ReadOnly Property BasefolderLocalPath As String
            Get
                Return _selectedBasefolder?.LocalPath
            End Get
        End Property

        Private Sub SetFunctions()
            If Not IsBasefolderSelected Then Return
            ' Display names come from the optional enum-name service, and the lambda yields
            ' Nothing when services are absent. An entry starts selected when the folder's
            ' AssignedFunctions already contains its value.
            Dim functionsList = NameValuePair(Of HumanResourcesEnums.BasisordnerFunktionen).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s))
            _functions = New SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.BasisordnerFunktionen))(functionsList, Function(s) _selectedBasefolder.AssignedFunctions.Contains(s.Value))
        End Sub

        Private _functions As SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.BasisordnerFunktionen))
        Public ReadOnly Property Functions As SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.BasisordnerFunktionen))
            Get
                Return _functions
            End Get
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling setter's name, for example BasefolderName, so that
        ''' property is raised again after the edit. ChangeLocalPath passes its name explicitly
        ''' because it is not the property being raised.
        ''' </summary>
        Private Sub OnBasefolderChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            If Not IsBasefolderSelected Then Return

            ' The folder is marked in the unit of work and HasChanges is set before the base
            ' class's OnSaveChanges is called.
            _repository.Basefolders.MarkAsChanged(_selectedBasefolder)
            HasChanges = True
            OnSaveChanges()
            OnPropertyChanged(propertyName)
        End Sub

        Public Sub SetBasefolderFunctionsFromSelection()
            If Not IsBasefolderSelected Then Return
            ' Replaces AssignedFunctions with the values of the ticked entries. It then saves to
            ' the environment before the unit-of-work change and auto-save.
            _selectedBasefolder.AssignedFunctions = _functions.GetSelectedItems().Select(Function(s) s.Value).ToList()
            SaveToEnvironment()
            OnBasefolderChanged()
        End Sub

        Public Sub ChangeLocalPath(path As String)
            ' A path that is not an existing directory is ignored without notice, so this method
            ' only sets LocalPath to a directory that exists at call time.
            If Not IsBasefolderSelected OrElse System.IO.Directory.Exists(path) = False Then Return
            _selectedBasefolder.LocalPath = path
            SaveToEnvironment()
            OnBasefolderChanged(NameOf(BasefolderLocalPath))
        End Sub

        Private Sub SaveToEnvironment()
            Try
                ' BusyOperations is a counter, so overlapping operations nest. The Finally block
                ' decrements it even when the save throws, and errors go to the optional exception
                ' handler instead of propagating.
                BusyOperations += 1
                Dim saveCommand = _commands?.GetSaveBasefoldersToEnvironmentCommand()
                saveCommand?.Save(_basefolders)
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveToEnvironment))
            Finally
                BusyOperations -= 1
            End Try
        End Sub

        Public Sub AddFolder()
            ' A new folder gets a fresh GUID and Number 1 whatever numbers already exist. It is
            ' added to both the unit of work and the bound collection, then selected, which also
            ' rebuilds Functions.
            Dim newFolder As New BaseFolder With {.BaseFolderUID = Guid.NewGuid(), .Name = "Neuer Ordner", .Number = 1}
            _repository.Basefolders.Add(newFolder)
            _basefolders.Add(newFolder)
            SelectedBasefolder = newFolder
            HasChanges = True
            OnSaveChanges()
            SaveToEnvironment()
        End Sub

        Public Sub RemoveFolder()
            If Not IsBasefolderSelected Then Return
            ' The folder is removed from the unit of work and the bound list before saving.
            ' Afterwards the first remaining folder is selected, or Nothing if the list is now
            ' empty.
            _repository.Basefolders.Delete(_selectedBasefolder)
            _basefolders.Remove(_selectedBasefolder)
            HasChanges = True
            OnSaveChanges()
            SaveToEnvironment()
            SelectedBasefolder = _basefolders.FirstOrDefault()
        End Sub

        Public Async Function LoadBasefoldersAsync() As Task
            Try
                BusyOperations += 1
                ' The query runs inside Task.Factory.StartNew and its result is ordered by Number.
                ' Assigning it through the Basefolders setter selects the first folder, so numbers
                ' 3, 1, 2 load as 1, 2, 3 and folder 1 is selected.
                Basefolders = Await Task.Factory.StartNew(Function() New ObjectModel.ObservableCollection(Of BaseFolder)(_commands?.GetGetBaseFoldersCommand()?.GetBaseFolders(True).OrderBy(Function(s) s.Number)))
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingFolders, ex, NameOf(LoadBasefoldersAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class
End Namespace
