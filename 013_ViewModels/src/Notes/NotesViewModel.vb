Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Notes
Imports ViewModels.Common.Commands
Imports ViewModels.IO
Imports ViewModels.IO.Commands
Imports ViewModels.Services

Namespace Notes
    ''' <summary>
    ''' The notes of one linked object (a task, meeting, reservation, employment, ...) or of the
    ''' user's days in an interval, loaded from the notes repository for the user's employment.
    ''' </summary>
    Public Class NotesViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Holds the notes of one linked object or of a date interval for the employment given at
        ''' construction. Both LoadNotesAsync overloads pass a repository query as a closure to
        ''' LoadAsync. LoadAsync runs the query on a background task, replaces Notes with a new
        ''' collection and clears HasChanges. A failure is reported and leaves an empty list.
        ''' Because Notes is always replaced rather than edited in place, views follow the Notes
        ''' property change, not the collection's item events.
        ''' </summary>
        Private ReadOnly _repository As INotesRepository
        ''' <summary>
        ''' Every query in this class reads notes for this employment. It is fixed at construction.
        ''' </summary>
        Private ReadOnly _employmentUID As Guid
        ''' <summary>
        ''' This may be Nothing. The call in LoadAsync uses ?., so a failed load then only empties
        ''' the list.
        ''' </summary>
        Private ReadOnly _exceptionHandler As IExceptionHandler
        Private ReadOnly _localizationService As IViewModelStringsService
        Private ReadOnly _createNoteCommand As ICreateNoteCommand
        Private ReadOnly _enumNamesService As IEnumNamesService
        Private ReadOnly _editRtfCommand As IEditRtfTextCommand
        Private ReadOnly _loadRtfCommand As ILoadRtfFromFileCommand
        Private ReadOnly _saveRtfCommand As ISaveRtfToFileCommand
        Private ReadOnly _getRtfTemplatesCommand As IGetRtfTemplatesCommand
        Private ReadOnly _editNoteCommand As IEditNoteCommand
        Private ReadOnly _printNoteCommand As IPrintNoteCommand
        Private ReadOnly _selectParentNoteCommand As ISelectParentNoteCommand
        Private ReadOnly _getEmploymentCommand As Employees.IGetEmploymentCommand
        Private ReadOnly _switchNoteLinkCommand As ISwitchNoteLinkCommand
        Private ReadOnly _showNoteCommand As IShowNoteCommand
        Private ReadOnly _loadingNotificationService As ILoadingNotificationService

        Public Sub New(repository As INotesRepository, employmentUID As Guid, exceptionHandler As IExceptionHandler, createNoteCommand As ICreateNoteCommand,
                       enumNamesService As IEnumNamesService, editRtfCommand As IEditRtfTextCommand, loadRtfCommand As ILoadRtfFromFileCommand,
                       saveRtfCommand As ISaveRtfToFileCommand, getRtfTemplatesCommand As IGetRtfTemplatesCommand, editNoteCommand As IEditNoteCommand,
                       printNoteCommand As IPrintNoteCommand, localizationService As IViewModelStringsService, selectParentNoteCommand As ISelectParentNoteCommand,
                       getEmploymentCommand As Employees.IGetEmploymentCommand, switchNoteLinkCommand As ISwitchNoteLinkCommand,
                       Optional showNoteCommand As IShowNoteCommand = Nothing, Optional loadingNotificationService As ILoadingNotificationService = Nothing)
            _repository = ArgumentNull(repository, Nothing, ".ctor")
            _employmentUID = employmentUID
            _exceptionHandler = exceptionHandler
            _createNoteCommand = createNoteCommand
            _enumNamesService = enumNamesService
            _editRtfCommand = editRtfCommand
            _loadRtfCommand = loadRtfCommand
            _saveRtfCommand = saveRtfCommand
            _getRtfTemplatesCommand = getRtfTemplatesCommand
            _editNoteCommand = editNoteCommand
            _printNoteCommand = printNoteCommand
            _localizationService = localizationService
            _selectParentNoteCommand = selectParentNoteCommand
            _getEmploymentCommand = getEmploymentCommand
            _switchNoteLinkCommand = switchNoteLinkCommand
            ' These are the only optional dependencies, and both may be Nothing.
            _showNoteCommand = showNoteCommand
            _loadingNotificationService = loadingNotificationService
        End Sub

        Private _notes As New ObservableCollection(Of Note)
        Public Property Notes As ObservableCollection(Of Note)
            Get
                Return _notes
            End Get
            Private Set(value As ObservableCollection(Of Note))
                _notes = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The notes linked to the object, for the given day when one is given. Without a linked
        ''' object the list is emptied.
        ''' </summary>
        Public Async Function LoadNotesAsync(linkType As NotizenLinkTypen, linkId As Guid?, Optional day As Date? = Nothing) As Task
            ' Example: linkId Nothing or Guid.Empty gives an empty list at once. There is no
            ' repository call, BusyOperations is not raised and HasChanges keeps its value.
            If Not linkId.HasValue OrElse linkId.Value = Guid.Empty Then
                Notes = New ObservableCollection(Of Note)
                Return
            End If
            ' The closure reads linkId.Value on the background task. This is safe because the
            ' guard above has already returned for Nothing.
            Await LoadAsync(Function() _repository.GetNotes(_employmentUID, linkType, linkId.Value, day))
        End Function

        ''' <summary>
        ''' The notes of the user's days from start to end.
        ''' </summary>
        Public Async Function LoadNotesAsync(intervalStart As Date, intervalEnd As Date) As Task
            ' The bounds are passed as given. Nothing here checks that intervalStart comes before
            ' intervalEnd.
            Await LoadAsync(Function() _repository.GetNotes(_employmentUID, intervalStart, intervalEnd))
        End Function

        Private Async Function LoadAsync(getNotes As Func(Of IEnumerable(Of Note))) As Task
            Try
                BusyOperations += 1
                ' A repository result of Nothing counts as no notes. ToList runs inside the task,
                ' so a lazy query is enumerated off the caller's thread.
                Dim loaded = Await Task.Run(Function() If(getNotes(), Enumerable.Empty(Of Note)()).ToList())
                Notes = New ObservableCollection(Of Note)(loaded)
                ' A freshly loaded list holds no edits, so any change flag left from the previous
                ' notes is cleared.
                HasChanges = False
            Catch ex As Exception
                ' When the localization service is missing, the message is Nothing. NameOf yields
                ' "LoadNotesAsync" for both overloads, so the source does not show which overload
                ' failed.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadNotesAsync))
                ' After a failure the old notes are dropped, but HasChanges keeps its previous
                ' value.
                Notes = New ObservableCollection(Of Note)
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class
End Namespace
