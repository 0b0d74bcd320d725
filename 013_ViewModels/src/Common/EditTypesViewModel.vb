' Edits the Type records of one TypTypen category. LoadDataAsync fills Types from the repository,
' sorted by SortId and then Name. The selected record's fields are exposed as bindable properties,
' and each setter writes straight into that object, marks it changed in the repository and
' triggers OnSaveChanges from the base class. Creating and deleting a record follow the same
' pattern: change the repository, set HasChanges, then save. The repository is required, while the
' exception handler, strings service and symbol picker are optional and are skipped when absent.
Imports ViewModels.Services
Imports Models.Common
Imports HumanResourcesEnums
Imports DevExpressHelpers
Imports System.Runtime.CompilerServices

Namespace Common
Public Class EditTypesViewModel
    Inherits AutoSaveViewModelBase

#Region "Public Properties"
    ''' <summary>
    ''' The category used to load types and stamped into pk of new records; LoadDataAsync can
    ''' replace it.
    ''' </summary>
    Private _type As TypTypen
    Private _repository As ITypesRepository
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService

    Public Property Types As ObjectModel.ObservableCollection(Of Type)
        Get
            Return _types
        End Get
        Private Set(ByVal value As ObjectModel.ObservableCollection(Of Type))
            If Not Object.Equals(_types, value) Then
                _types = value
                OnPropertyChanged(NameOf(Types))
            End If
        End Set
    End Property
    Private _types As New ObjectModel.ObservableCollection(Of Type)

    Public Property SelectedType As Type
        Get
            Return _selectedType
        End Get
        Set(ByVal value As Type)
            ' Changing the selection re-raises every field property below, because their getters
            ' read from _selectedType rather than from fields of their own.
            If Not Object.Equals(_selectedType, value) Then
                _selectedType = value
                OnPropertyChanged(NameOf(SelectedType))
                OnPropertyChanged(NameOf(TypeName))
                OnPropertyChanged(NameOf(TypeShortName))
                OnPropertyChanged(NameOf(TypeSortId))
                OnPropertyChanged(NameOf(TypeColor))
                OnPropertyChanged(NameOf(TypeNote))
                OnPropertyChanged(NameOf(TypeSymbolUID))
                ' IsTypeSelected follows the null state of the new selection.
                IsTypeSelected = (value IsNot Nothing)
                OnPropertyChanged(NameOf(SymbolImage))
            End If
        End Set
    End Property
    Private _selectedType As Type

#Region "Type Fields"
    Public Property TypeName As String
        Get
            Return _selectedType?.Name
        End Get
        Set(ByVal value As String)
            If _selectedType IsNot Nothing AndAlso Not String.Equals(_selectedType.Name, value) Then
                _selectedType.Name = value
                OnTypeChanged()
            End If
        End Set
    End Property

    Public Property TypeShortName As String
        Get
            Return _selectedType?.Shortname
        End Get
        Set(ByVal value As String)
            If _selectedType IsNot Nothing AndAlso Not String.Equals(_selectedType.Shortname, value) Then
                _selectedType.Shortname = value
                OnTypeChanged()
            End If
        End Set
    End Property

    Public Property TypeSortId As Integer
        Get
            Return If(_selectedType?.SortId, Nothing)
        End Get
        Set(ByVal value As Integer)
            If _selectedType IsNot Nothing AndAlso _selectedType.SortId <> value Then
                _selectedType.SortId = value
                OnTypeChanged()
            End If
        End Set
    End Property

    Public Property TypeColor As Integer
        Get
            ' Returns -1 when nothing is selected, the same value CreateNewType gives a new record
            ' as its default color.
            Return If(_selectedType?.Color, -1)
        End Get
        Set(ByVal value As Integer)
            If _selectedType IsNot Nothing AndAlso _selectedType.Color <> value Then
                _selectedType.Color = value
                OnTypeChanged()
            End If
        End Set
    End Property

    Public Property TypeNote As String
        Get
            Return _selectedType?.Note
        End Get
        Set(ByVal value As String)
            If _selectedType IsNot Nothing AndAlso Not String.Equals(_selectedType.Note, value) Then
                _selectedType.Note = value
                OnTypeChanged()
            End If
        End Set
    End Property

    Public Property TypeSymbolUID As Guid?
        Get
            Return _selectedType?.SymbolUID
        End Get
        Private Set(value As Guid?)
            If _selectedType IsNot Nothing AndAlso IsDifferent(_selectedType.SymbolUID, value) Then
                _selectedType.SymbolUID = value
                OnTypeChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' CallerMemberName supplies the calling property's name, so an edit through TypeNote raises a
    ''' change for TypeNote after the record has been marked changed and saving has been triggered.
    ''' </summary>
    Private Sub OnTypeChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        _repository.MarkAsChanged(_selectedType)
        HasChanges = True
        OnSaveChanges()
        OnPropertyChanged(propertyName)
    End Sub

    Public Sub CreateNewType()
        ' The new SortId is one above the current maximum, or 1 when the list is empty. For
        ' example, SortIds 1, 2 and 5 give 6.
        Dim sortId As Integer = If(_types?.Count <> 0, _types.Max(Function(x As Type) As Integer
                                                                      Return x.SortId
                                                                  End Function) + 1, 1)
        Dim newType As New Type With {
            .Name = "Neuer Typ",
            .Color = -1,
            .Shortname = "NT",
            .SortId = sortId,
            .pk = _type,
            .TypeUID = Guid.NewGuid
        }
        ' The record is registered with the repository and saving is triggered before it joins the
        ' list and becomes the selection.
        _repository.Add(newType)
        HasChanges = True
        OnSaveChanges()
        _types.Add(newType)
        SelectedType = newType
    End Sub

    Public Sub DeleteSelectedType()
        ' Captured before removal so that the later comparison can tell whether the selection
        ' still refers to the deleted record.
        Dim deletedType As Type = _selectedType
        _repository.Delete(deletedType)
        HasChanges = True
        _types.Remove(deletedType)
        OnSaveChanges()
        If Object.Equals(deletedType, _selectedType) Then
            SelectedType = Nothing
        End If
    End Sub

    Public Property IsTypeSelected As Boolean
        Get
            Return _isTypeSelected
        End Get
        Private Set(ByVal value As Boolean)
            If _isTypeSelected <> value Then
                _isTypeSelected = value
                OnPropertyChanged(NameOf(IsTypeSelected))
            End If
        End Set
    End Property
    Private _isTypeSelected As Boolean

#End Region 'Type Fields

#Region "Type Symbol"
    Private _selectSymbolCommand As ISelectSymbolCommand
    Public ReadOnly Property SymbolImage As Byte()
        Get
            Return _selectedType?.Icon
        End Get
    End Property

    Public Sub SelectSymbol()
        ' Does nothing when there is no selection, no symbol picker, or when the picker returns no
        ' symbol.
        If _selectedType Is Nothing Then Exit Sub
        If _selectSymbolCommand Is Nothing Then Exit Sub
        Dim selectedSymbol As Symbol = _selectSymbolCommand.GetSymbol
        If selectedSymbol Is Nothing Then Exit Sub
        _selectedType.Icon = selectedSymbol.SymbolSmall
        ' The private setter marks the record changed and saves it, as other field edits do. The
        ' Icon assigned above raises no notification of its own, so SymbolImage is raised
        ' explicitly afterwards.
        TypeSymbolUID = selectedSymbol.SymbolUID
        OnPropertyChanged(NameOf(SymbolImage))
    End Sub


#End Region
#End Region 'Public Properties

    Public Sub New(ByVal repository As ITypesRepository,
                   ByVal [type] As TypTypen,
                   Optional ByVal exceptionHandler As IExceptionHandler = Nothing,
                   Optional ByVal localizationService As IViewModelStringsService = Nothing,
                   Optional ByVal selectSymbolCommand As ISelectSymbolCommand = Nothing)
        ' Only the repository is mandatory. The other services are checked for Nothing wherever
        ' they are used.
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _type = [type]
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        _selectSymbolCommand = selectSymbolCommand
    End Sub

    Public Async Function LoadDataAsync(ByVal typeId As Guid?, Optional ByVal type As TypTypen? = Nothing) As Task
        Try
            IsBusy = True
            ' A category passed in replaces the stored one for later calls as well, and Nothing
            ' keeps the current category.
            _type = If(type, _type)
            ' Only the GetTypes call runs on a worker thread. OrderBy is deferred, so the sorting
            ' happens when the collection below enumerates the data.
            Dim data = Await Task.Run(Function()
                                          Return _repository.GetTypes(_type).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name)
                                      End Function)
            Types = New ObjectModel.ObservableCollection(Of Type)(data)
            If typeId IsNot Nothing Then
                ' Selects the record with the given TypeUID, and if none matches, the earlier
                ' selection is kept.
                Dim selected = _types.FirstOrDefault(Function(x) x.TypeUID = typeId.Value)
                SelectedType = If(selected, _selectedType)
            End If
        Catch ex As Exception
            ' With no handler the error goes unreported, and IsBusy is still reset in Finally.
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingTypes, ex, NameOf(LoadDataAsync))
        Finally
            IsBusy = False
        End Try
    End Function

    Public Async Function SaveDataAsync() As Task
        ' Saving runs synchronously on the caller's thread, so the returned task is already
        ' complete.
        _repository.SaveChanges()
    End Function

End Class
End Namespace
