' View model for editing stickers. It loads them from the repository on a background task and
' shows the selected sticker's fields as bindable properties. Each field setter writes straight to
' the selected Sticker object, marks it changed in the repository and sets HasUnsavedChanges.
' Changing SelectedSticker raises notifications for every derived field, so bound views refresh
' together. Setting HasUnsavedChanges to False also clears the repository's change tracking, which
' SaveChangesAsync does once the save returns.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models.Common
Imports ViewModels.Services

Namespace Common
Public Class EditStickersViewModel
    Inherits ViewModelBase

    Private _repository As IStickersRepository
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService

    Private _types As List(Of NameValuePair(Of Stickertypen))
    Private _stickers As ObservableCollection(Of Sticker)
    Private _selectedSticker As Sticker

    Private _selectSymbolCommand As ISelectSymbolCommand

    Private _hasUnsavedChanges As Boolean

    ''' <summary>
    ''' Only the repository is required. Without an exception handler or strings service, load and
    ''' save errors are swallowed. Without a select-symbol command, CanSelectSymbol stays False.
    ''' enumNamesService is used only here to build the type list.
    ''' </summary>
    Public Sub New(repository As IStickersRepository, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing, Optional enumNamesService As IEnumNamesService = Nothing, Optional selectSymbolCommand As ISelectSymbolCommand = Nothing)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService

        _selectSymbolCommand = selectSymbolCommand
        ' The type list is built once. Each entry's name comes from the enum names service, or is
        ' Nothing when no service is given, and its value is the enum cast to Integer.
        _types = NameValuePair(Of Stickertypen).CreateList(Function(x) enumNamesService?.GetName(x), Function(x) CInt(x.Value))
    End Sub

    Public ReadOnly Property Types As IEnumerable(Of NameValuePair(Of Stickertypen))
        Get
            Return _types
        End Get
    End Property

    Public Property Stickers As ObservableCollection(Of Sticker)
        Get
            Return _stickers
        End Get
        Set(value As ObservableCollection(Of Sticker))
            If Not Equals(_stickers, value) Then
                ' The selection is captured before raising the notification, so a handler that
                ' picks a sticker during OnPropertyChanged keeps its choice.
                Dim oldSticker = _selectedSticker
                _stickers = value
                OnPropertyChanged(NameOf(Stickers))
                ' If nothing changed the selection, the first item of the new collection is
                ' selected, or Nothing for a Nothing collection. After loading, that is the
                ' sticker with the lowest SortId.
                If Equals(oldSticker, _selectedSticker) Then
                    SelectedSticker = If(value Is Nothing, Nothing, value.FirstOrDefault())
                End If
            End If
        End Set
    End Property

    Public Property SelectedSticker As Sticker
        Get
            Return _selectedSticker
        End Get
        Set(value As Sticker)
            If Not Equals(_selectedSticker, value) Then
                _selectedSticker = value
                ' All Sticker* properties read through _selectedSticker, so each needs its own
                ' notification when the selection changes.
                OnPropertyChanged(NameOf(SelectedSticker))
                OnPropertyChanged(NameOf(IsStickerSelected))
                OnPropertyChanged(NameOf(StickerColor))
                OnPropertyChanged(NameOf(StickerIcon))
                OnPropertyChanged(NameOf(StickerName))
                OnPropertyChanged(NameOf(StickerShortname))
                OnPropertyChanged(NameOf(StickerSortId))
                OnPropertyChanged(NameOf(StickerType))
                OnPropertyChanged(NameOf(StickerValidFrom))
                OnPropertyChanged(NameOf(StickerValidTo))
                OnPropertyChanged(NameOf(StickerValue))
                OnPropertyChanged(NameOf(CanSelectSymbol))
            End If
        End Set
    End Property

    Public ReadOnly Property IsStickerSelected As Boolean
        Get
            Return _selectedSticker IsNot Nothing
        End Get
    End Property

    Public Property StickerColor As Integer
        Get
            ' -1 is reported when nothing is selected, the same value CreateNewSticker gives a new
            ' sticker.
            Return If(_selectedSticker?.Color, -1)
        End Get
        Set(value As Integer)
            If _selectedSticker IsNot Nothing AndAlso _selectedSticker.Color <> value Then
                _selectedSticker.Color = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property StickerIcon As Byte()
        Get
            Return _selectedSticker?.SymbolIcon
        End Get
    End Property

    Public Property StickerName As String
        Get
            Return _selectedSticker?.Name
        End Get
        Set(ByVal value As String)
            ' The value is shortened to 200 characters before the comparison, so the check and the
            ' stored name both use the shortened text.
            value = GetCuttedString(value, 200)
            If _selectedSticker IsNot Nothing AndAlso Not String.Equals(_selectedSticker.Name, value) Then
                _selectedSticker.Name = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public Property StickerShortname As String
        Get
            Return _selectedSticker?.Shortname
        End Get
        Set(ByVal value As String)
            ' Same pattern as StickerName, with a limit of 10 characters.
            value = GetCuttedString(value, 10)
            If _selectedSticker IsNot Nothing AndAlso Not String.Equals(_selectedSticker.Shortname, value) Then
                _selectedSticker.Shortname = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public Property StickerSortId As Integer
        Get
            Return If(_selectedSticker?.SortId, 0)
        End Get
        Set(value As Integer)
            If _selectedSticker IsNot Nothing AndAlso _selectedSticker.SortId <> value Then
                _selectedSticker.SortId = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public Property StickerType As Stickertypen
        Get
            ' With no selection this reports Eintrag, the type a new sticker starts with.
            Return If(_selectedSticker?.Type, Stickertypen.Eintrag)
        End Get
        Set(value As Stickertypen)
            If _selectedSticker IsNot Nothing AndAlso _selectedSticker.Type <> value Then
                _selectedSticker.Type = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public Property StickerValidFrom As Date?
        Get
            Return _selectedSticker?.ValidFrom
        End Get
        Set(ByVal value As Date?)
            ' The nullable dates are compared through IsDifferent rather than <>.
            If (_selectedSticker IsNot Nothing) AndAlso IsDifferent(_selectedSticker.ValidFrom, value) Then
                _selectedSticker.ValidFrom = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public Property StickerValidTo As Date?
        Get
            Return _selectedSticker?.ValidTo
        End Get
        Set(ByVal value As Date?)
            If (_selectedSticker IsNot Nothing) AndAlso IsDifferent(_selectedSticker.ValidTo, value) Then
                _selectedSticker.ValidTo = value
                OnStickerChanged()
            End If
        End Set
    End Property

    Public Property StickerValue As Integer
        Get
            Return If(_selectedSticker?.Value, 0)
        End Get
        Set(value As Integer)
            If _selectedSticker IsNot Nothing AndAlso _selectedSticker.Value <> value Then
                _selectedSticker.Value = value
                OnStickerChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the calling setter's name, so for example the StickerName setter
    ''' raises StickerName. SetSymbol passes StickerIcon explicitly because it is not a property
    ''' setter.
    ''' </summary>
    Private Sub OnStickerChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        _repository.MarkAsChanged(_selectedSticker)
        HasUnsavedChanges = True
        OnPropertyChanged(propertyName)
    End Sub

    Public ReadOnly Property CanSelectSymbol As Boolean
        Get
            Return _selectedSticker IsNot Nothing AndAlso _selectSymbolCommand IsNot Nothing
        End Get
    End Property

    Public Sub CreateNewSticker()
        ' The new SortId is one past the current maximum. For SortIds 1, 4 and 2 this gives 5, and
        ' with no stickers it gives 1.
        Dim newSortId = If((_stickers IsNot Nothing) AndAlso (_stickers.Count > 0), _stickers.Max(Function(x) x.SortId) + 1, 1)
        Dim newSticker = New Sticker() With {
            .Color = -1,
            .Name = "Neuer Sticker",
            .SortId = newSortId,
            .StickerUID = Guid.NewGuid(),
            .Type = Stickertypen.Eintrag
        }
        ' Without a loaded collection nothing is added, and the repository is left untouched.
        If _stickers Is Nothing Then Return
        ' The sticker goes to both the repository, so it is saved, and the visible collection, so
        ' it is listed. It is then selected, which refreshes all field bindings.
        _repository.Add(newSticker)
        _stickers.Add(newSticker)
        HasUnsavedChanges = True
        SelectedSticker = newSticker
    End Sub

    Public Sub SetSymbol()
        If CanSelectSymbol Then
            Dim symbol = _selectSymbolCommand.GetSymbol()
            ' A Nothing result leaves the sticker and the unsaved flag unchanged.
            If symbol IsNot Nothing Then
                _selectedSticker.SymbolUID = symbol.SymbolUID
                _selectedSticker.SymbolIcon = symbol.SymbolSmall
                ' Both SymbolUID and SymbolIcon are set, but only StickerIcon is notified because
                ' no property shows the UID.
                OnStickerChanged(NameOf(StickerIcon))
            End If
        End If
    End Sub

    Private Function GetStickers() As ObservableCollection(Of Sticker)
        ' Stickers are ordered by SortId, and ties are ordered by Name.
        Return New ObservableCollection(Of Sticker)(_repository.GetAll().OrderBy(Function(st) st.SortId).ThenBy(Function(st) st.Name))
    End Function

    Public Property HasUnsavedChanges As Boolean
        Get
            Return _hasUnsavedChanges
        End Get
        Set(ByVal value As Boolean)
            If _hasUnsavedChanges <> value Then
                _hasUnsavedChanges = value
                ' Only the change to False clears repository tracking. Setting True leaves the
                ' repository's tracked changes as they are.
                If Not value Then
                    _repository.ClearChanges()
                End If
                OnPropertyChanged(NameOf(HasUnsavedChanges))
            End If
        End Set
    End Property

    Public Async Function LoadStickersAsync() As Task
        Try
            ' The counter is incremented inside Try and decremented in Finally, so it stays
            ' balanced when loading throws.
            BusyOperations += 1
            ' GetStickers runs off the calling thread, and Stickers is assigned after the await on
            ' the continuation.
            Stickers = Await Task.Factory.StartNew(Function() GetStickers())
        Catch ex As Exception
            ' Both services may be Nothing, in which case the exception is silently dropped.
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadStickersAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Public Async Function SaveChangesAsync() As Task
        Try
            BusyOperations += 1
            ' The flag is only cleared if SaveChanges returns without throwing. On failure the
            ' flag and the repository's tracked changes remain, so a later save can retry.
            Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
            HasUnsavedChanges = False
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, NameOf(SaveChangesAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
