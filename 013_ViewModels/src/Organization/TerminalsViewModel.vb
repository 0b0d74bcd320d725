' Loads terminal records, status choices and user choices from an Entity Framework context, then
' lets a view edit the selected terminal through wrapper properties that read and write that
' entity directly. LoadDataAsync runs the queries on a background task and publishes the results
' afterwards through the property setters. Each wrapper edit goes through OnTerminalChanged, which
' sets HasChanges and raises the notification. Start and end dates are paired with boolean flags
' that switch between the current time and no date. CreateNewTerminal and DeleteSelectedTerminal
' keep the context and the observable collection in step, and they rely on Terminals having been
' loaded first.
Imports System.Collections.ObjectModel
Imports ViewModels.Common.Commands
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports HumanResourcesEnums
Imports ViewModels.Services

Namespace Organization

Public Class TerminalsViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Shared by LoadData on the background task and by the create and delete methods; the
    ''' constructor rejects Nothing.
    ''' </summary>
    Private _context As Entities
    Private _enumNames As IEnumNamesService
    Private _localizationService As IViewModelStringsService
    ''' <summary>
    ''' Holds the same entity instances the context tracks, so edits made through the wrapper
    ''' properties change tracked entities directly.
    ''' </summary>
    Private _terminals As ObservableCollection(Of FST_Terminals)
    Public Property Terminals As ObservableCollection(Of FST_Terminals)
        Get
            Return _terminals
        End Get
        Private Set(ByVal value As ObservableCollection(Of FST_Terminals))
            _terminals = value
            OnPropertyChanged(NameOf(Terminals))
        End Set
    End Property

    Private _states As New List(Of NameValuePair(Of TerminalStatuswerte))
    Public Property States As List(Of NameValuePair(Of TerminalStatuswerte))
        Get
            Return _states
        End Get
        Private Set
            If Not Object.Equals(_states, Value) Then
                _states = Value
                OnPropertyChanged(NameOf(States))
            End If
        End Set
    End Property

    ''' <summary>
    ''' After loading, the first entry is "Keiner" with Guid.Empty, which TerminalUser stores as no
    ''' user.
    ''' </summary>
    Private _users As New List(Of NameValuePair(Of Guid))
    Public Property Users As List(Of NameValuePair(Of Guid))
        Get
            Return _users
        End Get
        Private Set
            If Not Object.Equals(_users, Value) Then
                _users = Value
                OnPropertyChanged(NameOf(Users))
            End If
        End Set
    End Property

    Private _selectedTerminal As FST_Terminals
    Public Property SelectedTerminal As FST_Terminals
        Get
            Return _selectedTerminal
        End Get
        Set
            ' On a new selection, notifications are raised for every wrapper so bound controls
            ' reread all fields of the new terminal.
            If Not Object.Equals(_selectedTerminal, Value) Then
                _selectedTerminal = Value
                OnPropertyChanged(NameOf(SelectedTerminal))
                OnPropertyChanged(NameOf(TerminalId))
                OnPropertyChanged(NameOf(TerminalName))
                OnPropertyChanged(NameOf(TerminalShortName))
                OnPropertyChanged(NameOf(TerminalStart))
                OnPropertyChanged(NameOf(TerminalEnd))
                OnPropertyChanged(NameOf(TerminalSystemId))
                OnPropertyChanged(NameOf(TerminalUser))
                OnPropertyChanged(NameOf(TerminalState))

                ' The backing field is written instead of the property, so the flag setter does
                ' not run; that setter would overwrite AktivBis with Date.Now or Nothing and set
                ' HasChanges just from selecting.
                _terminalHasEndDate = Me.TerminalEnd.HasValue
                OnPropertyChanged(NameOf(TerminalHasEndDate))

                _terminalHasStartDate = Me.TerminalStart.HasValue
                OnPropertyChanged(NameOf(TerminalHasStartDate))

                OnPropertyChanged(NameOf(AuthorizationCodeSetValue))
                OnPropertyChanged(NameOf(IsTerminalSelected))
            End If
        End Set
    End Property

    Public Property TerminalId As Integer
        Get
            ' Gives 0 when no terminal is selected.
            Return If(_selectedTerminal?.TerminalNr, 0)
        End Get
        Set(ByVal value As Integer)
            ' Ignoring unchanged values keeps HasChanges false when bindings write back the value
            ' they just read.
            If _selectedTerminal Is Nothing OrElse _selectedTerminal.TerminalNr = value Then Return
            _selectedTerminal.TerminalNr = value
            OnTerminalChanged(NameOf(TerminalId))
        End Set
    End Property

    Public Property TerminalName As String
        Get
            Return _selectedTerminal?.TerminalName
        End Get
        Set(ByVal value As String)
            If _selectedTerminal Is Nothing OrElse String.Equals(_selectedTerminal.TerminalName, value) Then Return
            _selectedTerminal.TerminalName = value
            OnTerminalChanged(NameOf(TerminalName))
        End Set
    End Property

    Public Property TerminalShortName As String
        Get
            Return _selectedTerminal?.Kürzel
        End Get
        Set(ByVal value As String)
            If _selectedTerminal Is Nothing OrElse String.Equals(_selectedTerminal.Kürzel, value) Then Return
            _selectedTerminal.Kürzel = value
            OnTerminalChanged(NameOf(TerminalShortName))
        End Set
    End Property

    Public Property TerminalStart As Date?
        Get
            Return _selectedTerminal?.AktivAb
        End Get
        Set(ByVal value As Date?)
            ' Only writes when IsDifferent reports a change between the stored and the new
            ' nullable date.
            If _selectedTerminal Is Nothing OrElse Not IsDifferent(_selectedTerminal.AktivAb, value) Then Return
            _selectedTerminal.AktivAb = value
            OnTerminalChanged(NameOf(TerminalStart))
            ' Keeps the flag in step with a direct date edit; only PropertyChanged is raised for
            ' the flag, since HasChanges was already set above.
            _terminalHasStartDate = value.HasValue
            OnPropertyChanged(NameOf(TerminalHasStartDate))
        End Set
    End Property

    Private _terminalHasStartDate As Boolean
    Public Property TerminalHasStartDate As Boolean
        Get
            Return _terminalHasStartDate
        End Get
        Set(ByVal value As Boolean)
            ' Toggling on writes Date.Now into TerminalStart, toggling off clears it. Example:
            ' flag False and AktivAb Nothing, user checks the box, field becomes True, HasChanges
            ' is set, then TerminalStart gets the current time and its setter writes True into the
            ' field again. With no terminal selected, the flag still changes but the TerminalStart
            ' setter returns early.
            If _terminalHasStartDate = value Then Return
            _terminalHasStartDate = value
            OnTerminalChanged(NameOf(TerminalHasStartDate))
            If _terminalHasStartDate Then
                Me.TerminalStart = Date.Now
            Else
                Me.TerminalStart = Nothing
            End If
        End Set
    End Property

    Public Property TerminalEnd As Date?
        Get
            Return _selectedTerminal?.AktivBis
        End Get
        Set(ByVal value As Date?)
            ' Same handling as TerminalStart, for AktivBis and the end flag.
            If _selectedTerminal Is Nothing OrElse Not IsDifferent(_selectedTerminal.AktivBis, value) Then Return
            _selectedTerminal.AktivBis = value
            OnTerminalChanged(NameOf(TerminalEnd))
            _terminalHasEndDate = value.HasValue
            OnPropertyChanged(NameOf(TerminalHasEndDate))
        End Set
    End Property

    Private _terminalHasEndDate As Boolean
    Public Property TerminalHasEndDate As Boolean
        Get
            Return _terminalHasEndDate
        End Get
        Set(ByVal value As Boolean)
            ' Mirrors TerminalHasStartDate for the end date.
            If _terminalHasEndDate = value Then Return
            _terminalHasEndDate = value
            OnTerminalChanged(NameOf(TerminalHasEndDate))
            If _terminalHasEndDate Then
                Me.TerminalEnd = Date.Now
            Else
                Me.TerminalEnd = Nothing
            End If
        End Set
    End Property

    Public Property TerminalSystemId As String
        Get
            Return _selectedTerminal?.SysId
        End Get
        Set(ByVal value As String)
            If _selectedTerminal Is Nothing OrElse String.Equals(_selectedTerminal.SysId, value) Then Return
            _selectedTerminal.SysId = value
            OnTerminalChanged(NameOf(TerminalSystemId))
        End Set
    End Property

    Public Property TerminalUser As Guid
        Get
            ' Both no selection and a Nothing BenutzerUID give Guid.Empty, matching the "Keiner"
            ' entry.
            Dim newValue = _selectedTerminal?.BenutzerUID
            Return If(newValue, Guid.Empty)
        End Get
        Set(ByVal value As Guid)
            ' Guid.Empty becomes Nothing, so choosing "Keiner" stores no user. Example:
            ' BenutzerUID Nothing and value Guid.Empty give newValue Nothing, and the setter
            ' returns without a change only if IsDifferent finds the two equal.
            Dim newValue = If(value = Guid.Empty, New Guid?, value)
            If _selectedTerminal Is Nothing OrElse Not IsDifferent(_selectedTerminal.BenutzerUID, newValue) Then Return
            _selectedTerminal.BenutzerUID = newValue
            OnTerminalChanged(NameOf(TerminalUser))
        End Set
    End Property

    Public Property TerminalState As TerminalStatuswerte
        Get
            ' Nothing for an enum return type yields its default, the zero value.
            If _selectedTerminal Is Nothing Then Return Nothing

            Return _selectedTerminal.Status
        End Get
        Set(ByVal value As TerminalStatuswerte)
            If _selectedTerminal Is Nothing OrElse _selectedTerminal.Status = value Then Return
            _selectedTerminal.Status = value
            OnTerminalChanged(NameOf(TerminalState))
        End Set
    End Property

    Public ReadOnly Property IsTerminalSelected As Boolean
        Get
            Return _selectedTerminal IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Only reports whether a code is set, never the code itself; the result is Nothing when no
    ''' localization service was given.
    ''' </summary>
    Public ReadOnly Property AuthorizationCodeSetValue As String
        Get
            If String.IsNullOrWhiteSpace(_selectedTerminal?.Autorisierungscode) Then
                Return _localizationService?.IsNotSet
            End If
            Return _localizationService?.IsSet
        End Get
    End Property

    ''' <summary>
    ''' CallerMemberName fills the name only when no argument is passed; the calls shown all pass
    ''' NameOf.
    ''' </summary>
    Private Sub OnTerminalChanged(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        HasChanges = True
        OnPropertyChanged(propertyName)
    End Sub

    Private _getHashedPasswordCommand As IGetNewHashedPasswordCommand
    ''' <summary>
    ''' A blank result from the command is treated as no new password and leaves the existing code
    ''' in place; otherwise the hashed value replaces Autorisierungscode and the set or not set text
    ''' is refreshed.
    ''' </summary>
    Public Sub SetNewPassword()
        If _getHashedPasswordCommand Is Nothing OrElse _selectedTerminal Is Nothing Then Return
        Dim newPassword = _getHashedPasswordCommand.GetNewPassword()
        If String.IsNullOrWhiteSpace(newPassword) Then Return

        _selectedTerminal.Autorisierungscode = newPassword
        OnTerminalChanged(NameOf(AuthorizationCodeSetValue))
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="context">Entity-Context</param>
    Public Sub New(ByVal context As Entities, ByVal enumNames As IEnumNamesService, localizationService As IViewModelStringsService,
                   getPasswordCommand As IGetNewHashedPasswordCommand)
        ' Only the context is required; the other services may be Nothing, and the members using
        ' them check for that.
        If context Is Nothing Then Throw New ArgumentNullException("context")
        _context = context
        _enumNames = enumNames
        _localizationService = localizationService
        _getHashedPasswordCommand = getPasswordCommand
    End Sub

    ''' <summary>
    ''' Carries the loaded lists from the background task back to the caller, so the bound
    ''' properties are assigned only after the Await.
    ''' </summary>
    Private Class LoadResult
        Public States As List(Of NameValuePair(Of TerminalStatuswerte))
        Public Terminals As ObservableCollection(Of FST_Terminals)
        Public Users As List(Of NameValuePair(Of Guid))
    End Class

    Private Function LoadData() As LoadResult
        ' The name comes from the enum names service, falling back to the enum's ToString when the
        ' service is missing or returns Nothing.
        Dim states = NameValuePair(Of TerminalStatuswerte).CreateList(Function(x) If(_enumNames?.GetName(x), x.ToString()))

        ' Terminals with an empty TerminalUID or Storno set are left out; ToList runs the query on
        ' the background task.
        Dim terminals = New ObservableCollection(Of FST_Terminals)(_context.FST_TerminalsSet.Where(Function(x) x.TerminalUID <> Guid.Empty AndAlso Not x.Storno).ToList)

        Dim users = _context.FST_BenutzerSet.Where(Function(x) Not x.Storno).Select(Function(x) New NameValuePair(Of Guid) With {.Name = x.Anmeldename, .Value = x.BenutzerUID}).ToList
        ' Inserted at index 0 so the empty choice leads the list.
        users.Insert(0, New NameValuePair(Of Guid)("Keiner", Guid.Empty))

        Return New LoadResult With {.States = states, .Terminals = terminals, .Users = users}
    End Function

    ''' <summary>
    ''' Neues Terminal anlegen
    ''' </summary>
    Public Sub CreateNewTerminal()
        Dim newId As Integer
        ' Count is used as a Boolean, so any nonzero count is True. Example: SortIds 1, 4 and 2
        ' give newId 5; an empty or unloaded list gives 1.
        If _terminals IsNot Nothing AndAlso _terminals.Count Then
            newId = _terminals.Max(Function(x) x.SortId) + 1
        Else
            newId = 1
        End If

        Dim newTerminal As New FST_Terminals With {
            .Kürzel = "NT",
            .SortId = newId,
            .TerminalName = "Neues Terminal",
            .TerminalUID = Guid.NewGuid
        }
        ' The entity is added to the context, shown in the list and then selected, which raises
        ' notifications for all wrappers.
        _context.FST_TerminalsSet.Add(newTerminal)
        _terminals.Add(newTerminal)
        Me.SelectedTerminal = newTerminal
    End Sub

    ''' <summary>
    ''' Ausgewähltes Terminal löschen
    ''' </summary>
    Public Sub DeleteSelectedTerminal()
        If _selectedTerminal Is Nothing Then Return
        ' Remove is called only for entities the context neither added nor detached; a terminal
        ' created but not yet saved skips it, and in every case the entity is taken out of the
        ' Local view and the list.
        If _context.Entry(_selectedTerminal).State <> Entity.EntityState.Added AndAlso
            _context.Entry(_selectedTerminal).State <> Entity.EntityState.Detached Then
            _context.FST_TerminalsSet.Remove(_selectedTerminal)
        End If
        _context.FST_TerminalsSet.Local.Remove(_selectedTerminal)
        _terminals.Remove(_selectedTerminal)
        ' Clearing the selection makes the wrappers return their empty values and
        ' IsTerminalSelected False.
        Me.SelectedTerminal = Nothing
    End Sub

    Public Async Function LoadDataAsync() As Task
        Try
            IsBusy = True
            ' LoadData runs on a thread-pool task; the property assignments below run after the
            ' Await on the captured context.
            Dim loadResult = Await Task.Factory.StartNew(Function() LoadData())

            States = loadResult.States
            Users = loadResult.Users
            Terminals = loadResult.Terminals
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so IsBusy never stays True after a failed load.
            IsBusy = False
        End Try
    End Function

End Class

End Namespace
