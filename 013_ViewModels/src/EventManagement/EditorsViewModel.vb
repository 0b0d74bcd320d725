' Manages the list of people assigned as editors to the currently selected event, along with the
' selected entry's function, note, photo and name for binding. Loading runs GetData on a worker
' thread, and a version counter ensures only the most recent load replaces Editors and sets
' _eventUID. Every add, remove or edit goes both to the repository unit of work and to the
' observable collection, so the two stay in step, and HasChanges is set after each change.
' Changing SelectedEditor raises notifications for every property that reads the selected entry.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Models.Common
Imports Models.Events
Imports Models.Employees
Imports Models.TaskManagement
Imports ViewModels.Employees.Command
Imports ViewModels.EventManagement.Commands
Imports ViewModels.Services
Imports HRM = HumanResourcesEnums
Imports Employment = Models.Employees.Employment

Namespace EventManagement
Partial Public Class EditorsViewModel
    Inherits ViewModelBase

#Region "Fields"

    Private _repository As IEventsUnitOfWork
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    ''' <summary>
    ''' Built once in the constructor and never replaced afterwards.
    ''' </summary>
    Private _Functions As IList(Of NameValuePair(Of HRM.Events.Bearbeiterfunktionen))
    ''' <summary>
    ''' When True, the EditorFunction and EditorNote setters ignore writes.
    ''' </summary>
    Private _SuppressChanges As Boolean
    Private _editors As ObservableCollection(Of EventEditor)
    Private _selectedEditor As EventEditor
    Private _enumNamesLocalizer As IEnumNamesService
    ''' <summary>
    ''' Stays Nothing until a load finishes, so CanAddEditors is False before then. It is assigned
    ''' only in the Finally block of LoadEditorsAsync, and only by the most recent load.
    ''' </summary>
    Private _eventUID As Guid?
    Private _selectEmploymentCommand As ISelectEmploymentCommand
    ''' <summary>
    ''' Raised by each load request and whenever the event selection is cleared. A running load
    ''' compares its own captured copy against this value to decide whether its result still
    ''' applies.
    ''' </summary>
    Private _loadVersion As Integer

#End Region

    ''' <summary>
    ''' Only the repository is required. The other services may be Nothing, and members reach them
    ''' through ?. or guard them with the Can* properties.
    ''' </summary>
    Public Sub New(
        repository As IEventsUnitOfWork, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing,
        Optional selectEmploymentCommand As ISelectEmploymentCommand = Nothing, Optional enumNamesLocalizer As IEnumNamesService = Nothing)
        If repository Is Nothing Then
            Throw New ArgumentNullException(NameOf(repository))
        End If
        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        _enumNamesLocalizer = enumNamesLocalizer
        _selectEmploymentCommand = selectEmploymentCommand
        ' If no enum name service is given, every name in the list is Nothing.
        _Functions = NameValuePair(Of HRM.Events.Bearbeiterfunktionen).CreateList(Function(x As HRM.Events.Bearbeiterfunktionen) enumNamesLocalizer?.GetName(x), Function(x) CInt(x.Value))
    End Sub

#Region "Properties"

    ' ##################################################################################################

    Public ReadOnly Property Functions As IList(Of NameValuePair(Of HRM.Events.Bearbeiterfunktionen))
        Get
            Return _Functions
        End Get
    End Property


    ''' <summary>
    ''' Kennzeichen, ob Property-Changes unterdrückt werden
    ''' </summary>
    Public Property SuppressChanges As Boolean
        Get
            Return _SuppressChanges
        End Get
        Set
            _SuppressChanges = Value
        End Set
    End Property

    ''' <summary>
    ''' Die Einträge
    ''' </summary>
    Public Property Editors As ObservableCollection(Of EventEditor)
        Get
            Return _editors
        End Get
        Set
            ' Only replacing the whole collection raises a notification here. Items added to or
            ' removed from it are reported by the ObservableCollection itself.
            If Not Equals(_editors, Value) Then
                _editors = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Der selektierte Eintrag
    ''' </summary>
    Public Property SelectedEditor As EventEditor
        Get
            Return _selectedEditor
        End Get
        Set
            If Not Equals(_selectedEditor, Value) Then
                _selectedEditor = Value
                OnPropertyChanged()
                ' abhängige Properties
                OnPropertyChanged(NameOf(CanRemoveEditor))
                OnPropertyChanged(NameOf(EditorFoto))
                OnPropertyChanged(NameOf(EditorFunction))
                OnPropertyChanged(NameOf(EditorFunctionName))
                OnPropertyChanged(NameOf(CanSetEmployment))
                OnPropertyChanged(NameOf(EditorName))
                OnPropertyChanged(NameOf(EditorNote))
                OnPropertyChanged(NameOf(IsEditorSelected))
            End If
        End Set
    End Property


    ' ##################################################################################################

    ''' <summary>
    ''' Die Funktion des selektierten Eintrags
    ''' </summary>
    Public Property EditorFunction As HRM.Events.Bearbeiterfunktionen
        Get
            ' Returns Undefiniert when nothing is selected, so a bound selector always has a
            ' value.
            Return If(_selectedEditor IsNot Nothing, _selectedEditor.Function, HRM.Events.Bearbeiterfunktionen.Undefiniert)
        End Get
        Set
            ' The write happens only if an entry is selected, the value actually differs and
            ' changes are not suppressed. OnEditorChanged then raises the notification for
            ' EditorFunction through CallerMemberName, and the display name follows.
            If _selectedEditor IsNot Nothing AndAlso _selectedEditor.Function <> Value AndAlso Not SuppressChanges Then
                _selectedEditor.Function = Value
                OnEditorChanged()
                OnPropertyChanged(NameOf(EditorFunctionName))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Eine Notiz zum selektierten Eintrag
    ''' </summary>
    Public Property EditorNote As String
        Get
            Return _selectedEditor?.Note
        End Get
        Set
            ' Uses the same guards as EditorFunction. String.Equals treats Nothing and Nothing as
            ' equal, so clearing an empty note does not mark the entry as changed.
            If Not SuppressChanges AndAlso _selectedEditor IsNot Nothing AndAlso Not String.Equals(_selectedEditor.Note, Value) Then
                _selectedEditor.Note = Value
                OnEditorChanged()
            End If
        End Set
    End Property

    ' ##################################################################################################

    ''' <summary>
    ''' Das Foto des selektierten Eintrags
    ''' </summary>
    Public ReadOnly Property EditorFoto As Byte()
        Get
            Return _selectedEditor?.Foto
        End Get
    End Property

    ''' <summary>
    ''' Der Name der Funktion zur UI
    ''' </summary>
    Public ReadOnly Property EditorFunctionName As String
        Get
            ' Returns an empty string when nothing is selected. It is Nothing when there is no
            ' enum name service.
            Return If(_selectedEditor Is Nothing, String.Empty, _enumNamesLocalizer?.GetName(_selectedEditor.Function))
        End Get
    End Property

    ''' <summary>
    ''' Der Name zur UI
    ''' </summary>
    Public ReadOnly Property EditorName As String
        Get
            Return _selectedEditor?.Nickname
        End Get
    End Property


    ''' <summary>
    ''' Kennzeichen, ob ein Eintrag selektiert ist
    ''' </summary>
    Public ReadOnly Property IsEditorSelected As Boolean
        Get
            Return _selectedEditor IsNot Nothing
        End Get
    End Property


    ' ##################################################################################################

    Private Sub OnEditorChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        ' Assumes an entry is selected; every caller checks this first. The notification name
        ' defaults to the calling member's name, and callers can pass a different one.
        _repository.Editors.MarkAsChanged(_selectedEditor)
        HasChanges = True
        OnPropertyChanged(propertyName)
    End Sub

#End Region

#Region "Behaviour"

    ' ##################################################################################################

    ''' <summary>
    ''' Kennzeichen, ob Einträge hinzugefügt werden können
    ''' </summary>
    Public ReadOnly Property CanAddEditors As Boolean
        Get
            ' Requires that a load has completed for some event and that a selection command is
            ' available. Notification for this property is raised only at the end of
            ' LoadEditorsAsync.
            Return _eventUID.HasValue AndAlso _selectEmploymentCommand IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Kennzeichen, ob ein Eintrag entfernt werden kann
    ''' </summary>
    Public ReadOnly Property CanRemoveEditor As Boolean
        Get
            Return _selectedEditor IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Kennzeichen, ob der Mitarbeiter eines selektierten Eintrags geändert werden kann
    ''' </summary>
    Public ReadOnly Property CanSetEmployment As Boolean
        Get
            Return _selectedEditor IsNot Nothing AndAlso _selectEmploymentCommand IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Fügt Einträge hinzu
    ''' </summary>
    Public Sub AddEditors()
        If CanAddEditors Then
            ' The employment UIDs already present in the list are passed to the selection command.
            Dim employmentUIDs As IEnumerable(Of Guid) = _editors.Select(Function(x As EventEditor) x.EmploymentUID)
            Dim employments As IEnumerable(Of Employment) = _selectEmploymentCommand.GetEmployments(If(employmentUIDs, New Guid() {}), True, Nothing, Nothing)
            ' If the selection is Nothing or empty, nothing changes. Otherwise each chosen
            ' employment becomes a new entry with a fresh AssignmentUID and the default function
            ' Organisator.
            If employments IsNot Nothing AndAlso employments.Count > 0 Then
                For Each employment As Employment In employments
                    Dim EventEditor As EventEditor = New EventEditor With {
                        .AssignmentUID = Guid.NewGuid(),
                        .BusinessName = employment.BusinessName,
                        .DepartmentName = employment.DepartmentName,
                        .EmploymentUID = employment.EmploymentUID,
                        .EventUID = _eventUID.Value,
                        .Foto = employment.EmployeeFoto,
                        .Function = HRM.Events.Bearbeiterfunktionen.Organisator,
                        .Nickname = employment.EmployeeName
                    }
                    ' Each entry is added to the repository and to the visible list, and
                    ' HasChanges is set once after the loop.
                    _repository.Editors.Add(EventEditor)
                    _editors.Add(EventEditor)
                Next
                HasChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entfernt einen Eintrag
    ''' </summary>
    Public Sub RemoveEditor()
        If CanRemoveEditor Then
            ' After removal, the selection moves to the first remaining entry, or to Nothing if
            ' the list is now empty. The SelectedEditor setter refreshes all the dependent
            ' properties.
            _repository.Editors.Delete(_selectedEditor)
            _editors.Remove(_selectedEditor)
            HasChanges = True
            SelectedEditor = _editors?.FirstOrDefault
        End If
    End Sub


    ''' <summary>
    ''' Setzt den Mitarbeiter für einen Eintrag 
    ''' </summary>
    Public Sub SetEditorEmployment()
        If CanSetEmployment Then
            ' Passes no UIDs, so the current employment is not passed to the command.
            Dim employment As Employment = _selectEmploymentCommand.GetEmployment(New Guid() {}, True, Nothing, Nothing)
            ' If the choice is cancelled, or the same employment is chosen again, the entry is
            ' left untouched. AssignmentUID and Function are always kept as they were.
            If employment IsNot Nothing AndAlso Not employment.EmploymentUID = _selectedEditor.EmploymentUID Then
                _selectedEditor.EmploymentUID = employment.EmploymentUID
                _selectedEditor.BusinessName = employment.BusinessName
                _selectedEditor.DepartmentName = employment.DepartmentName
                _selectedEditor.Foto = employment.EmployeeFoto
                _selectedEditor.Nickname = employment.EmployeeName
                ' Passes EditorName explicitly, because the default name would be this method's
                ' name. EditorFoto is notified separately because it changed too.
                OnEditorChanged(NameOf(EditorName))
                OnPropertyChanged(NameOf(EditorFoto))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs on a worker thread started by LoadEditorsAsync, which uses only the editors from the
    ''' returned pair.
    ''' </summary>
    Private Function GetData(eventUID As Guid) As Tuple(Of ObservableCollection(Of EventEditor), IList(Of TaskData))
        Dim editors As ObservableCollection(Of EventEditor) = GetEditors(eventUID)
        Dim tasks As IList(Of TaskData) = _repository.Tasks.GetEventTasks(eventUID)
        Return New Tuple(Of ObservableCollection(Of EventEditor), IList(Of TaskData))(editors, tasks)
    End Function

    Private Function GetEditors(eventUID As Guid) As ObservableCollection(Of EventEditor)
        Dim _editorsInCache As IList(Of EventEditor) = _repository.Editors.GetEventEditors(eventUID)
        ' Sorts ascending by Nickname, so the list shows entries in name order.
        Dim _editors As IOrderedEnumerable(Of EventEditor) = _editorsInCache.OrderBy(Function(editor As EventEditor) editor.Nickname)
        Return New ObservableCollection(Of EventEditor)(_editors)
    End Function

#End Region

#Region "Selection Commands"

    ''' <summary>
    ''' Looks up the employment on another task. If nothing is found, the ArgumentException is
    ''' caught by the same Try block and reported through the exception handler.
    ''' </summary>
    Public Async Function AddEditorAsync(eventUID As Guid, employmentUID As Guid) As Task
        Try
            ' Mitarbeiterdetails vom Server holen
            Dim employment As Employment = Await Task.Factory.StartNew(Function() _repository.EmployeeEmployments.GetEmployments({employmentUID}).FirstOrDefault)
            If employment Is Nothing Then
                Throw New ArgumentException($"No employment for with id '{employmentUID}' found.")
            End If
            ' neuen Eintrag anlegen
            Dim Editor As EventEditor = New EventEditor With {
                    .AssignmentUID = Guid.NewGuid(),
                    .BusinessName = employment.BusinessName,
                    .DepartmentName = employment.DepartmentName,
                    .EmploymentUID = employmentUID,
                    .EventUID = eventUID,
                    .Foto = employment.EmployeeFoto,
                    .Function = HRM.Events.Bearbeiterfunktionen.Organisator,
                    .Nickname = employment.EmployeeName
                }
            ' The entry always goes into the repository. It is shown in the list only when
            ' eventUID matches the loaded event. For example, with event A loaded, a call for
            ' event B stores the new entry but leaves Editors unchanged.
            _repository.Editors.Add(Editor)
            HasChanges = True
            If _editors IsNot Nothing AndAlso _eventUID.HasValue AndAlso _eventUID.Value = eventUID Then
                _editors.Add(Editor)
            End If
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorAddingEventEditor, ex, NameOf(AddEditorAsync))
        End Try
    End Function

#End Region

#Region "EventManagement Events"

    Public Async Function LoadEditorsAsync(eventUID As Guid) As Task
        ' For example, if LoadEditorsAsync(A) takes version 1 and LoadEditorsAsync(B) takes
        ' version 2 before A finishes, A finds 1 different from 2 and discards its result, while
        ' B's result is applied.
        _loadVersion += 1
        Dim loadVersion As Integer = _loadVersion
        Try
            ' The counter goes up here and comes down in Finally, whatever the version check
            ' decides, so the busy count stays balanced.
            BusyOperations += 1
            Dim result As Tuple(Of ObservableCollection(Of EventEditor), IList(Of TaskData)) = Await Task.Run(Function() GetData(eventUID))
            If loadVersion = _loadVersion Then
                Editors = result.Item1
            End If
        Catch ex As Exception
            If loadVersion = _loadVersion Then
                ' A failed load that is still current leaves an empty list instead of entries from
                ' the previous event.
                Editors = New ObservableCollection(Of EventEditor)()
            End If
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadEditorsAsync))
        Finally
            If loadVersion = _loadVersion Then
                ' The event UID is taken over even when loading failed, so CanAddEditors can
                ' become True with an empty list.
                _eventUID = eventUID
                OnPropertyChanged(NameOf(CanAddEditors))
            End If
            BusyOperations -= 1
        End Try
    End Function


#End Region

#Region "EventsListViewModel Events"

    Public Async Sub HandleSelectedEventChanged(ev As [Event])
        ' The selection is cleared first so the detail properties do not show an entry from the
        ' old event.
        SelectedEditor = Nothing
        If ev Is Nothing Then
            ' Raising the version makes any load still running ignore its result.
            _loadVersion += 1
            Editors = New ObservableCollection(Of EventEditor)
        Else
            Await LoadEditorsAsync(ev.EventUID)
        End If
    End Sub

    Public Async Sub HandleCopiedFromTemplate([event] As [Event], templateInfo As TemplateSelectionResult)
        ' Reloads only when the template copy included editors; otherwise the list shown is
        ' unchanged.
        If templateInfo.CopyEditors Then
            SelectedEditor = Nothing
            Await LoadEditorsAsync([event].EventUID)
        End If
    End Sub

#End Region

End Class
End Namespace
