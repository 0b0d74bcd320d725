' Exposes a list of status entries of one type for editing, with a single selected entry whose
' fields are surfaced as flat bindable properties. LoadDataAsync fills the internal-value choices
' and the sorted state list, and can restore a selection by its unique id. Every field setter
' writes straight into the selected State, then routes through OnStateChanged, which marks that
' state in the repository, sets HasChanges and triggers OnSaveChanges. CreateNewState,
' DeleteSelectedState and SelectSymbol change the list or the icon, update the repository and then
' adjust the selection.
Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Common
Imports ViewModels.Services

Namespace Common
Public Class EditStatesViewModel
    Inherits AutoSaveViewModelBase

    Private _repository As IStatesRepository
    ''' <summary>
    ''' Status type used both to load states and to stamp on states made by CreateNewState;
    ''' LoadDataAsync can replace it.
    ''' </summary>
    Private _type As StatuswerteTypen
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    ''' <summary>
    ''' Name/value choices for StateInternal; rebuilt on every load and empty until LoadDataAsync
    ''' succeeds.
    ''' </summary>
    Private _internals As List(Of NameValuePair(Of Integer))

    Private _selectSymbolCommand As ISelectSymbolCommand

    Public ReadOnly Property Internals As List(Of NameValuePair(Of Integer))
        Get
            Return _internals
        End Get
    End Property

    ''' <summary>
    ''' Starts as an empty collection, so CreateNewState and DeleteSelectedState can run before any
    ''' load.
    ''' </summary>
    Private _states As ObservableCollection(Of State) = New ObservableCollection(Of State)()
    Public Property States As ObservableCollection(Of State)
        Get
            Return _states
        End Get
        Private Set(value As ObservableCollection(Of State))
            If Equals(_states, value) = False Then
                _states = value
                OnPropertyChanged(NameOf(States))
            End If
        End Set
    End Property

    Private _selectedState As State

    Public Property SelectedState As State
        Get
            Return _selectedState
        End Get
        Set(value As State)
            ' A new selection changes every State-prefixed property and SymbolImage at once, so
            ' each is raised here to refresh bound editors.
            If Equals(_selectedState, value) = False Then
                _selectedState = value
                OnPropertyChanged(NameOf(SelectedState))
                OnPropertyChanged(NameOf(StateName))
                OnPropertyChanged(NameOf(StateShortName))
                OnPropertyChanged(NameOf(StateSortId))
                OnPropertyChanged(NameOf(StateColor))
                OnPropertyChanged(NameOf(StateNote))
                OnPropertyChanged(NameOf(StateSymbolUID))
                OnPropertyChanged(NameOf(StateIsDefault))
                OnPropertyChanged(NameOf(StateInternal))
                OnPropertyChanged(NameOf(StateHotkey))
                OnPropertyChanged(NameOf(StateModifierHasAlt))
                OnPropertyChanged(NameOf(StateModifierHasShift))
                OnPropertyChanged(NameOf(StateModifiersHasControl))

                OnPropertyChanged(NameOf(SymbolImage))

                ' Kept in step with the selection so views can enable editing only while a state
                ' is chosen.
                IsStateSelected = value IsNot Nothing
            End If
        End Set
    End Property

    Public Property StateName As String
        Get
            Return _selectedState?.Name
        End Get
        Set(value As String)
            ' Field setters do nothing without a selection or when the value is unchanged, so
            ' re-binding the same value never marks the state changed.
            If _selectedState IsNot Nothing AndAlso String.Equals(_selectedState.Name, value) = False Then
                _selectedState.Name = value
                ' CallerMemberName passes "StateName" here, so that property's change is raised
                ' inside OnStateChanged.
                OnStateChanged
                If _selectedState IsNot Nothing Then
                    _selectedState.Name = value
                End If
            End If
        End Set
    End Property

    Public Property StateShortName As String
        Get
            Return _selectedState?.ShortName
        End Get
        Set(value As String)
            If _selectedState IsNot Nothing AndAlso String.Equals(_selectedState.ShortName, value) = False Then
                _selectedState.ShortName = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateSortId As Integer
        Get
            ' Without a selection the numeric getters fall back to defaults: 0 here, -1 for color,
            ' False for flags.
            Return If(_selectedState?.SortId, 0)
        End Get
        Set(value As Integer)
            If _selectedState IsNot Nothing AndAlso _selectedState.SortId <> value Then
                _selectedState.SortId = value
                If _selectedState IsNot Nothing Then _selectedState.SortId = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateColor As Integer
        Get
            Return If(_selectedState?.Color, -1)
        End Get
        Set(value As Integer)
            If _selectedState IsNot Nothing AndAlso _selectedState.Color <> value Then
                _selectedState.Color = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateNote As String
        Get
            Return _selectedState?.Note
        End Get
        Set(value As String)
            If _selectedState IsNot Nothing AndAlso String.Equals(_selectedState.Note, value) = False Then
                _selectedState.Note = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateInternal As Integer
        Get
            Return If(_selectedState?.InternalValue, 0)
        End Get
        Set(value As Integer)
            If _selectedState IsNot Nothing AndAlso _selectedState.InternalValue <> value Then
                _selectedState.InternalValue = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateSymbolUID As Guid?
        Get
            Return _selectedState?.SymbolUID
        End Get
        Private Set(value As Guid?)
            If _selectedState IsNot Nothing AndAlso IsDifferent(_selectedState.SymbolUID, value) Then
                _selectedState.SymbolUID = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateIsDefault As Boolean
        Get
            Return If(_selectedState?.IsSetAsDefault, False)
        End Get
        Set(value As Boolean)
            If _selectedState IsNot Nothing AndAlso _selectedState.IsSetAsDefault <> value Then
                _selectedState.IsSetAsDefault = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateHotkey As Integer
        Get
            Return If(_selectedState?.Hotkey, 0)
        End Get
        Set(value As Integer)
            If _selectedState IsNot Nothing AndAlso IsDifferent(_selectedState.Hotkey, value) Then
                _selectedState.Hotkey = value
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateModifiersHasControl As Boolean
        Get
            ' The three modifier flags are views over one HotkeyModifiers value on the selected
            ' state.
            Return If(_selectedState?.HasModifier(StatusHotkeyModifiers.Control), False)
        End Get
        Set(value As Boolean)
            ' Each modifier setter rebuilds the whole modifier value from the other two current
            ' flags plus the new one, so toggling one never clears the others.
            If _selectedState IsNot Nothing AndAlso StateModifiersHasControl <> value Then
                SetModifiers(
                    If(_selectedState.HasModifier(StatusHotkeyModifiers.Alt), 1, 0),
                    If(_selectedState.HasModifier(StatusHotkeyModifiers.Shift), 1, 0),
                    If(value, 1, 0))
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateModifierHasAlt As Boolean
        Get
            Return If(_selectedState?.HasModifier(StatusHotkeyModifiers.Alt), False)
        End Get
        Set(value As Boolean)
            If _selectedState IsNot Nothing AndAlso StateModifierHasAlt <> value Then
                SetModifiers(
                    If(value, 1, 0),
                    If(_selectedState.HasModifier(StatusHotkeyModifiers.Shift), 1, 0),
                    If(_selectedState.HasModifier(StatusHotkeyModifiers.Control), 1, 0))
                OnStateChanged
            End If
        End Set
    End Property

    Public Property StateModifierHasShift As Boolean
        Get
            Return If(_selectedState?.HasModifier(StatusHotkeyModifiers.Shift), False)
        End Get
        Set(value As Boolean)
            If _selectedState IsNot Nothing AndAlso StateModifierHasShift <> value Then
                SetModifiers(
                    If(_selectedState.HasModifier(StatusHotkeyModifiers.Alt), 1, 0),
                    If(value, 1, 0),
                    If(_selectedState.HasModifier(StatusHotkeyModifiers.Control), 1, 0))
                OnStateChanged
            End If
        End Set
    End Property

    Private Sub SetModifiers(alt As Integer, shift As Integer, control As Integer)
        ' Each argument is 0 or 1, so multiplying keeps or drops that flag before the Or; for
        ' example Alt turned on while Shift is set and Control is not gives Alt Or Shift.
        Dim value = alt * StatusHotkeyModifiers.Alt Or shift * StatusHotkeyModifiers.Shift Or control * StatusHotkeyModifiers.Control
        _selectedState.HotkeyModifiers = value
    End Sub

    Private _isStateSelected As Boolean

    Public Property IsStateSelected As Boolean
        Get
            Return _isStateSelected
        End Get
        Private Set(value As Boolean)
            If _isStateSelected <> value Then
                _isStateSelected = value
                OnPropertyChanged(NameOf(IsStateSelected))
            End If
        End Set
    End Property

    Public ReadOnly Property SymbolImage As Byte()
        Get
            Return _selectedState?.Icon
        End Get
    End Property

    ''' <summary>
    ''' Called only from property setters; the caller's name becomes the raised property, so a
    ''' modifier setter raises only its own flag, not StateHotkey.
    ''' </summary>
    Private Sub OnStateChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        ' The state is marked in the repository before saving, so OnSaveChanges sees the edit as
        ' pending.
        _repository.MarkAsChanged(_selectedState)
        HasChanges = True
        OnPropertyChanged(propertyName)
        OnSaveChanges
    End Sub

    ''' <summary>
    ''' Appends a default-named state of the current type, with SortId one past the highest in the
    ''' list: SortIds 3 and 7 give 8, an empty list gives 1.
    ''' </summary>
    Public Sub CreateNewState()
        Dim maxValue As Integer
        If _states IsNot Nothing AndAlso _states.Count <> 0 Then
            maxValue = _states.Max(Function(x) x.SortId) + 1
        Else
            maxValue = 1
        End If

        Dim state = New State With {
            .Name = "Neuer Status",
            .Color = -1,
            .ShortName = "NS",
            .SortId = maxValue,
            .Type = _type,
            .StateUID = Guid.NewGuid
        }
        ' The repository learns of the state and the save is triggered before it joins the list
        ' and becomes selected, so selecting it refreshes editors on an already registered object.
        _repository.Add(state)
        HasChanges = True
        OnSaveChanges
        _states.Add(state)

        SelectedState = state
    End Sub

    Public Sub DeleteSelectedState()
        _repository.Delete(_selectedState)
        HasChanges = True
        ' The deleted state is kept to detect whether removing it or saving moved the selection
        ' elsewhere.
        Dim oldValue = _selectedState
        _states.Remove(_selectedState)
        OnSaveChanges
        ' Only if the selection still points at the deleted state does it move to the first
        ' remaining state, or to Nothing when the list is now empty.
        If Equals(oldValue, _selectedState) Then
            SelectedState = _states.FirstOrDefault()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing without a selection or a symbol picker, or when the picker returns Nothing.
    ''' </summary>
    Public Sub SelectSymbol()
        If _selectedState Is Nothing OrElse _selectSymbolCommand Is Nothing Then
            Return
        End If

        Dim symbol As Symbol = _selectSymbolCommand.GetSymbol
        If symbol IsNot Nothing Then
            ' The icon bytes are set directly; the symbol id then goes through the private setter,
            ' which marks the state changed only when the id differs.
            _selectedState.Icon = symbol.SymbolSmall
            StateSymbolUID = symbol.SymbolUID
            ' Raised by hand because setting Icon does not notify SymbolImage.
            OnPropertyChanged(NameOf(SymbolImage))
        End If
    End Sub

    Public Sub New(repository As IStatesRepository, type As StatuswerteTypen, exceptionHandler As IExceptionHandler, localizationService As IViewModelStringsService, selectSymbolCommand As ISelectSymbolCommand)
        ' Only the repository is required; the other services may be Nothing and are null-checked
        ' where used.
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _type = type
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        _selectSymbolCommand = selectSymbolCommand

        _internals = New List(Of NameValuePair(Of Integer))
    End Sub

    ''' <summary>
    ''' An optional type replaces the stored one for this load and for later CreateNewState calls.
    ''' </summary>
    Public Async Function LoadDataAsync(state As Guid?, Optional type As StatuswerteTypen? = Nothing) As Task
        Try
            IsBusy = True
            _type = If(type.HasValue, type.Value, _type)

            Dim values As IEnumerable(Of KeyValuePair(Of Integer, String))
            values = (New Lorvator.DataModels.HumanResources.Statuswerte).GetInternalValues(_type)
            ' Each source pair has its string first and integer key second in the NameValuePair; a
            ' Nothing result gives an empty list rather than Nothing.
            _internals = If(values Is Nothing, New List(Of NameValuePair(Of Integer)), values.Select(Function(x) New NameValuePair(Of Integer)(x.Value, x.Key)).ToList())
            OnPropertyChanged(NameOf(Internals))

            ' GetStates is called on a worker thread; the ordering by InternalValue, then SortId,
            ' then Name is lazy and runs when the collection below enumerates it.
            Dim loadedStates = Await Task.Run(Function() _repository.GetStates(_type, False).OrderBy(Function(x) x.InternalValue).ThenBy(Function(x) x.SortId).ThenBy(Function(x) x.Name))
            Me.States = New ObservableCollection(Of State)(loadedStates)
            If state.HasValue Then
                Dim foundState = _states.FirstOrDefault(Function(x) x.StateUID = state.Value)
                ' An id that matches no loaded state keeps the current selection instead of
                ' clearing it.
                Me.SelectedState = If(foundState, _selectedState)
            End If
            OnPropertyChanged(NameOf(States))
        Catch ex As Exception
            ' Any load failure goes to the handler with a localized message; with no handler it is
            ' dropped, and the Finally still clears IsBusy.
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingStates, ex)
        Finally
            IsBusy = False
        End Try
    End Function

    Public Async Function SaveDataAsync() As Task

    End Function

End Class
End Namespace
