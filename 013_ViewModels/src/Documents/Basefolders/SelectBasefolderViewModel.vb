' Lets the user pick a base-folder function and then a base folder for it. Changing
' SelectedBasefolderfunction starts a background load of that function's folders, ordered by
' Number. The result replaces Basefolders, which selects the first folder and raises
' SelectedBaseFolderChanged. After that, SelectedBaseFolderFunctionChanged reports the list entry
' matching that folder's first assigned function. A version counter drops results from loads that
' a later load has overtaken, and BusyOperations counts the loads in progress.
Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports Models.Common

Imports ExtensionMethods
Imports HumanResourcesEnums
Imports ViewModels.Documents.Commands
Imports ViewModels.Services
Imports ViewModels.DesignTimeData
Imports Models.Documents
Imports Models.Enums
Imports Models.DocumentHistory
Imports ViewModels.Documents.History

Namespace Documents.Basefolders
    Partial Public Class SelectBasefolderViewModel
        Inherits ViewModelBase

        Public Sub New(commands As IDocumentCommandsFactory,  Optional service As IServicesFactory = Nothing)
            MyBase.New

            ' Only the commands factory is required; every use of the services factory is
            ' null-conditional, so it may be omitted.
            If (commands Is Nothing) Then Throw New ArgumentNullException("commands")
            _commands = commands
            _service = service

            ' Display names come from the enum-names service; without a service the name lambda
            ' yields Nothing.
            _BasefolderFunctions = NameValuePair(Of BasisordnerFunktionen).CreateList(Function(s) _service?.GetEnumNamesService()?.GetName(s))

        End Sub

        Private _commands As IDocumentCommandsFactory
        Private _service As IServicesFactory


        Private _BasefolderFunctions As List(Of NameValuePair(Of BasisordnerFunktionen))
        Public ReadOnly Property BasefolderFunctions As List(Of NameValuePair(Of BasisordnerFunktionen))
            Get
                Return _BasefolderFunctions
            End Get
        End Property
        Public Event SelectedBaseFolderFunctionChanged(sender As Object, func As NameValuePair(Of BasisordnerFunktionen))
        Private Sub OnSelectedBaseFolderFunctionChanged(func As NameValuePair(Of BasisordnerFunktionen))
            RaiseEvent SelectedBaseFolderFunctionChanged(Me, func)
        End Sub
        ''' <summary>
        ''' The constructor starts no load, so Basefolders stays empty until this value changes or
        ''' LoadBasefoldersAsync is called.
        ''' </summary>
        Private _selectedBasefolderFunction As BasisordnerFunktionen = BasisordnerFunktionen.defaultBasisordner
        Public Property SelectedBasefolderfunction As BasisordnerFunktionen
            Get
                Return _selectedBasefolderFunction
            End Get
            Set
                ' Assigning the current value again neither raises PropertyChanged nor reloads.
                If (_selectedBasefolderFunction <> value) Then
                    _selectedBasefolderFunction = value

                    OnPropertyChanged()
                    ' LoadBasefoldersAsync raises SelectedBaseFolderFunctionChanged once the folders are loaded.
                    TryLoadBasefolders()
                End If
            End Set
        End Property


        Private _basefolders As ObservableCollection(Of BaseFolder) = New ObservableCollection(Of Models.Documents.BaseFolder)
        Public Property Basefolders As ObservableCollection(Of BaseFolder)
            Get
                Return _basefolders
            End Get
            Set
                ' Each load builds a new collection, so this always assigns after a load and
                ' resets the selection to the first folder, or Nothing when the list is empty.
                If (Not Object.Equals(_basefolders, Value)) Then
                    _basefolders = Value
                    OnPropertyChanged()
                    SelectedBasefolder = value.FirstOrDefault
                End If
            End Set
        End Property


        Public Event SelectedBaseFolderChanged(sender As Object, baseFolder As BaseFolder)
        Private Sub OnSelectedBaseFolderChanged(baseFolder As BaseFolder)
            RaiseEvent SelectedBaseFolderChanged(Me, baseFolder)
        End Sub
        Private _selectedBasefolder As BaseFolder
        Public Property SelectedBasefolder As BaseFolder
            Get
                Return _selectedBasefolder
            End Get
            Set
                ' Selection events fire only on an actual change.
                If (Not Object.Equals(_selectedBasefolder, value)) Then
                    _selectedBasefolder = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(IsBasefolderSelected))
                    OnSelectedBaseFolderChanged(value)
                End If
            End Set
        End Property
        Public ReadOnly Property IsBasefolderSelected As Boolean
            Get
                Return _selectedBasefolder IsNot Nothing
            End Get
        End Property

        Private _loadVersion As Integer
        ''' <summary>
        ''' Fire-and-forget wrapper so the property setter can start a load; LoadBasefoldersAsync
        ''' catches its own exceptions.
        ''' </summary>
        Private Async Sub TryLoadBasefolders()
            Await LoadBasefoldersAsync()
        End Sub
        Public Async Function LoadBasefoldersAsync() As Task
            Try
                BusyOperations += 1
                ' For example, changing the function twice quickly starts loads 1 and 2; if load 1
                ' finishes later, its version 1 differs from 2 and its result is dropped.
                _loadVersion += 1
                Dim version = _loadVersion
                ' OrderBy is deferred, so the sorting itself runs when the collection is built
                ' below, not on the worker thread.
                Dim folders = Await Task.Factory.StartNew(Function() _
                         _commands?.GetBasefolderCommand()?.GetBaseFolders(_selectedBasefolderFunction).OrderBy(Function(s) s.Number)
                                                          )
                ' A newer load has started since; its result takes precedence.
                If (version <> _loadVersion) Then Return
                Basefolders = New ObservableCollection(Of BaseFolder)(folders)
                ' If there are no folders or the first one has no assigned functions, this falls
                ' back to the first entry of BasefolderFunctions.
                OnSelectedBaseFolderFunctionChanged(BasefolderFunctions.FirstOrDefault(Function(s) s.Value = If(_basefolders.FirstOrDefault?.AssignedFunctions?.FirstOrDefault, BasefolderFunctions.FirstOrDefault.Value)))
            Catch ex As Exception
                ' The handler receives the localized loading-error text, the exception and this
                ' method's name.
                _service?.GetExceptionHandler()?.HandleException(_service?.GetLocalizationService()?.ErrorLoadingDocuments, ex, NameOf(LoadBasefoldersAsync))
            Finally
                ' Runs on the early Return too, so a dropped load still decrements the counter.
                BusyOperations -= 1
            End Try
        End Function
    End Class
End Namespace
