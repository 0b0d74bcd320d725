' A view model for a search screen. The user enters text and ticks result types, and any change to
' either recomputes CanSearch. SearchAsync runs the search command on a background thread using a
' snapshot of those inputs, then publishes the results and appends a history entry. Picking a
' history entry restores its text, filters and results. The selected result is opened through a
' command chosen by its type, and changes to notes reported through the note listener rename
' matching results.
Imports Models.Common
Imports Models.Notes
Imports ViewModels.Notes
Imports ViewModels.Services
Imports ViewModels.Solrotro.Commands.Search
Imports ViewModels.Solrotro.Search
Imports ViewModels.Tasks

Namespace Solrotro
Partial Public Class SolrotroSearchViewModel
    Inherits ViewModelBase
    Implements INoteUpdateListener

    Private _commands As ISolrotroCommandFactory
    Private _services As IServicesFactory

    Public Sub New(commands As ISolrotroCommandFactory, services As IServicesFactory)
        If commands Is Nothing Then Throw New ArgumentNullException(NameOf(commands))
        If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))

        _commands = commands
        _services = services

        ' Registering Me as the note listener lets NoteChanged rename results.
        ' CleanupPropertyChanged undoes this registration.
        _showNoteCommand = commands?.GetShowNoteCommand()
        _showNoteCommand?.AddNoteChangedListener(Me)

        _Types = GetTypes(services)
    End Sub

    Public Overrides Sub CleanupPropertyChanged()
        MyBase.CleanupPropertyChanged()
        _showNoteCommand?.RemoveNoteChangedListener()
    End Sub

    Private Function GetTypes(services As IServicesFactory) As List(Of FilterData(Of SearchResultTypes))
        Dim enumService = services.GetEnumNamesService()

        Dim retVal = New List(Of FilterData(Of SearchResultTypes))()

        ' Every enum value becomes a filter. Only Employment, Meeting, Note and Task start ticked.
        ' The label is Nothing when there is no enum names service.
        For Each orderStatus As SearchResultTypes In [Enum].GetValues(GetType(SearchResultTypes))
            Dim selected As Boolean
            Select Case orderStatus
                Case SearchResultTypes.Employment, SearchResultTypes.Meeting, SearchResultTypes.Note, SearchResultTypes.Task
                    selected = True
                Case Else
                    selected = False
            End Select
            Dim item = New FilterData(Of SearchResultTypes)(enumService?.GetName(orderStatus), orderStatus, selected)
            ' Ticking or unticking a filter recomputes CanSearch, in the same way as editing the
            ' text.
            AddHandler item.IsSelectedChanged, AddressOf OnSearchParameterChanged
            retVal.Add(item)
        Next

        Return retVal
    End Function

    Private _Types As IList(Of FilterData(Of SearchResultTypes))
    Public ReadOnly Property Types As IList(Of FilterData(Of SearchResultTypes))
        Get
            Return _Types
        End Get
    End Property

    Private _searchText As String
    Public Property SearchText As String
        Get
            Return _searchText
        End Get
        Set(value As String)
            ' The shared String.Equals accepts Nothing, but it treats Nothing and "" as different
            ' values.
            If String.Equals(_searchText, value) Then Exit Property
            _searchText = value

            OnSearchParameterChanged()
            OnPropertyChanged(NameOf(SearchText))
        End Set
    End Property

    Private Sub OnSearchParameterChanged()
        ' For example, text "  " with Note ticked gives False, and text "abc" with no types ticked
        ' also gives False.
        CanSearch = Types.Any(Function(x) x.IsSelected) AndAlso Not String.IsNullOrWhiteSpace(_searchText)
    End Sub

    ''' <summary>
    ''' Using an ObservableCollection lets bound views see added entries, while callers only receive
    ''' it as IEnumerable.
    ''' </summary>
    Private _history As IList(Of SearchHistoryEntry) = New ObjectModel.ObservableCollection(Of SearchHistoryEntry)
    Public ReadOnly Property History As IEnumerable(Of SearchHistoryEntry)
        Get
            Return _history
        End Get
    End Property

    Private _selectedHistoryEntry As SearchHistoryEntry
    Public Property SelectedHistoryEntry As SearchHistoryEntry
        Get
            Return _selectedHistoryEntry
        End Get
        Set(value As SearchHistoryEntry)
            If Equals(_selectedHistoryEntry, value) Then Exit Property
            _selectedHistoryEntry = value
            OnPropertyChanged(NameOf(SelectedHistoryEntry))
        End Set
    End Property

    Private _canSearch As Boolean = False

    Public Property CanSearch As Boolean
        Get
            Return _canSearch
        End Get
        Private Set(value As Boolean)
            If _canSearch = value Then Exit Property
            _canSearch = value
            OnPropertyChanged(NameOf(CanSearch))
        End Set
    End Property

    ''' <summary>
    ''' This restores the entry without searching again. Setting SearchText and each filter
    ''' recomputes CanSearch. The results are assigned last, so the SearchResults setter can then
    ''' select the first result.
    ''' </summary>
    Public Sub SetHistoryEntryResults()
        If _selectedHistoryEntry Is Nothing Then Exit Sub

        SearchText = _selectedHistoryEntry.SearchText

        For Each type In Types
            type.IsSelected = _selectedHistoryEntry.Types.Contains(type.Value)
        Next

        SearchResults = _selectedHistoryEntry.Results
    End Sub

    Private _showNoteCommand As IShowNoteCommand

    ''' <summary>
    ''' Employment results open contact info, notes open in an external window, and tasks open for
    ''' editing with an empty id array. Meeting results and any other types do nothing.
    ''' </summary>
    Public Sub ShowItem()
        If _selectedResult Is Nothing Then Exit Sub


        Select Case _selectedResult.Type
            Case SearchResultTypes.Employment
                _commands.GetShowEmploymentContactInfoCommand()?.ShowContactInfo(_selectedResult.Id)

            Case SearchResultTypes.Note
                Me.ShowNoteInExternalWindow(_selectedResult.Id)

            Case SearchResultTypes.Task
                Dim command As IEditTaskCommand = _commands.GetEditTaskCommand()
                If command Is Nothing Then Exit Sub
                command.EditTask(_selectedResult.Id, New Guid() {}, HumanResourcesEnums.TaskArten.JustForMe)

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Only notes are refreshed. UpdateNoteInExternalWindow does nothing unless the note window is
    ''' already open, so changing the selection never opens a new window.
    ''' </summary>
    Public Sub UpdateCurrentResult()
        If _selectedResult Is Nothing Then Exit Sub

        Select Case _selectedResult.Type
            Case SearchResultTypes.Note
                Me.UpdateNoteInExternalWindow(_selectedResult.Id)
        End Select
    End Sub

    Public Sub ShowNoteInExternalWindow(noteId As Guid)
        If _showNoteCommand Is Nothing Then Exit Sub
        _showNoteCommand.ShowNote(noteId)
    End Sub

    Private Sub UpdateNoteInExternalWindow(noteId As Guid)
        If _showNoteCommand Is Nothing OrElse Not _showNoteCommand.WindowOpen Then Exit Sub
        _showNoteCommand.ShowNote(noteId)
    End Sub

    ''' <summary>
    ''' Only the first result with the note's id gets the new title. Null notes, or notes with no
    ''' matching result, change nothing.
    ''' </summary>
    Public Sub NoteChanged(note As Note) Implements INoteUpdateListener.NoteChanged
        If note IsNot Nothing Then
            Dim sr = _searchResults.FirstOrDefault(Function(s) s.Id = note.NoteUID)
            If sr IsNot Nothing Then
                sr.Name = note.Title
            End If
        End If
    End Sub


    Public Event SearchResultsChanged()

    ''' <summary>
    ''' Starting with an empty array lets NoteChanged search the results before the first search has
    ''' run.
    ''' </summary>
    Private _searchResults As IList(Of SearchResult) = New SearchResult() {}
    Public Property SearchResults As IList(Of SearchResult)
        Get
            Return _searchResults
        End Get
        Set(value As IList(Of SearchResult))
            ' If nothing changed the selection while SearchResults was being announced, the first
            ' new result is selected, or Nothing when the list is empty. Only then is
            ' SearchResultsChanged raised.
            If Equals(_searchResults, value) Then Exit Property
            Dim previousResult = _selectedResult
            _searchResults = value
            OnPropertyChanged(NameOf(SearchResults))
            If Equals(_selectedResult, previousResult) Then
                SelectedResult = value.FirstOrDefault()
            End If
            RaiseEvent SearchResultsChanged()
        End Set
    End Property

    Private _selectedResult As SearchResult
    Public Property SelectedResult As SearchResult
        Get
            Return _selectedResult
        End Get
        Set(value As SearchResult)
            If Equals(_selectedResult, value) Then Exit Property
            _selectedResult = value
            OnPropertyChanged(NameOf(SelectedResult))
        End Set
    End Property

    Public Async Function SearchAsync() As Task
        Dim command As ISolrotroSearchCommand

        Dim localSearchText As String

        ' When CanSearch is False or no search command is available, this returns at once without
        ' touching BusyOperations.
        If _canSearch Then
            command = _commands.GetSolrotroSearchCommand()
            If command Is Nothing Then Exit Function
        Else
            Exit Function
        End If

        Try
            Me.BusyOperations += 1
            ' The text and ticked types are copied before the background run. Later edits
            ' therefore don't affect the running search, and the history entry records exactly the
            ' inputs that were used.
            localSearchText = Me._searchText

            Dim localTypes = New HashSet(Of SearchResultTypes)(Types.Where(Function(x) x.IsSelected).Select(Function(x) x.Value))
            ' Without an environment provider, the employment id falls back to Nothing.
            Dim localEmploymentId = If(_services.GetEnvironmentProvider()?.GetUserEmploymentId(), Nothing)
            Dim results = Await Task.Run(Function() command.Search(localSearchText, localTypes, localEmploymentId))
            SearchResults = results

            ' A history entry is added only after a successful search. A failure goes to the
            ' exception handler with the localized loading-error message and records nothing.
            _history.Add(New SearchHistoryEntry(localSearchText, localTypes, results))
        Catch ex As Exception
            _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData, ex, NameOf(SearchAsync))
        Finally
            ' The decrement sits in Finally so the busy counter stays balanced after failures too.
            Me.BusyOperations -= 1
        End Try

    End Function


End Class
End Namespace
