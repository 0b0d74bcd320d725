' Editing commands for the task view model: each Edit method opens an editor through an injected
' service and, when that editor reports a change, reloads the affected lookup list or refreshes
' the context name. Each Can method returns whether the matching service is present. GetStates and
' GetTypes build the lists that the state and type edits reload from the shared context.
' CreateAction adds a new action to both the repository and the shown list.
Imports System.Data.Entity
Imports ViewModels.Extensions
Imports Helpers
Imports HRM = Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.TaskManagement
Imports Models.Enums

Namespace TaskManagement

Partial Public Class EditTaskViewModel
    Inherits ViewModelBase
    Implements IDisposable

#Region "Methods"

    ''' <summary>
    ''' Loads only task states, sorted by SortId and then by name. The symbol stays Nothing when a
    ''' state has no SymbolUID.
    ''' </summary>
    Private Async Function GetStates(context As HRM.Entities) As Task(Of List(Of NameValuePair(Of Guid)))
        Dim statuses = Await (From x In context.StatuswerteSet
            Let symbol = If(x.SymbolUID Is Nothing, Nothing, x.Symbole.SymbolKlein)
            Where x.Typ = HumanResourcesEnums.StatuswerteTypen.Task
            Order By x.SortId, x.Bezeichnung
            Select New NameValuePair(Of Guid) With {
                .Name = x.Bezeichnung, .Image = symbol, .Value = x.StatusUID
                }).ToListAsync

        ' "Keiner" with Guid.Empty is put first as the no-selection choice, so three stored states
        ' give four entries.
        statuses.Insert(0, New NameValuePair(Of Guid)("Keiner", Guid.Empty))

        Return statuses
    End Function

    Private Async Function GetTypes(context As HRM.Entities) As Task(Of List(Of NameValuePair(Of Guid)))
        ' Loads only types that are not cancelled and whose kind equals _typesType. No ordering is
        ' applied.
        Dim types = Await (From x As HRM.Typen In context.TypenSet
            Let symbol = If(x.SymbolUID Is Nothing, Nothing, x.Symbole.SymbolKlein)
            Where Not x.Storno AndAlso x.Typ = _typesType
            Select New NameValuePair(Of Guid) With {.Value = x.TypUID, .Image = symbol, .Name = x.Bezeichnung}).ToListAsync

        types.Insert(0, New NameValuePair(Of Guid)("Keiner", Guid.Empty))

        Return types
    End Function

    ' The edit commands open the caller's editors; a list the editor changed is read again.
    Private Async Sub EditState()
        Try
            ' States is replaced with a new collection, and only when the editor returns True.
            If _editStates.EditStates(HumanResourcesEnums.StatuswerteTypen.Task) Then States = New ObjectModel.ReadOnlyCollection(Of NameValuePair(Of Guid))(Await GetStates(_context))
        Catch ex As Exception
            ' Errors go to the handler if one is set and are otherwise dropped, since an Async Sub
            ' cannot return them to its caller.
            _exceptionHandler?.HandleException("Fehler beim Bearbeiten der Status", ex, NameOf(EditState))
        End Try
    End Sub

    Private Function CanEditState() As Boolean
        Return _editStates IsNot Nothing
    End Function

    Private Sub EditContexts()
        If _editContexts.EditContexts() Then SetTaskContextName()
    End Sub

    Private Function CanEditContext() As Boolean
        Return _editContexts IsNot Nothing
    End Function

    Private Async Sub EditType()
        Try
            If _editTypes.EditTypes(_typesType) Then Types = New ObjectModel.ReadOnlyCollection(Of NameValuePair(Of Guid))(Await GetTypes(_context))
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Bearbeiten der Typen", ex, NameOf(EditType))
        End Try
    End Sub

    Private Function CanEditType() As Boolean
        Return _editTypes IsNot Nothing
    End Function

    Private Sub EditActionTypes()
        If _editTypes.EditTypes(HumanResourcesEnums.TypTypen.TaskAction) Then
            ' Unlike GetTypes, this query runs synchronously and adds neither symbols nor a
            ' "Keiner" entry.
            ActionTypes = (From x In _context.TypenSet Where Not x.Storno AndAlso x.Typ = HumanResourcesEnums.TypTypen.TaskAction
                           Select New NameValuePair(Of Guid) With {.Value = x.TypUID, .Name = x.Bezeichnung}).ToList
        End If
    End Sub

    Private Function CanEditActionTypes() As Boolean
        Return _editTypes IsNot Nothing
    End Function

    ''' <summary>
    ''' A new action of the user for the shown task, dated today, as its next step; it is selected
    ''' for editing and saved with the task.
    ''' </summary>
    Private Sub CreateAction()
        If Actions Is Nothing Then Actions = New ObjectModel.ObservableCollection(Of TaskActionData)
        ' Step is one past the highest existing step, or 1 when there are none. For example, steps
        ' 1, 2 and 5 give 6.
        Dim action As New TaskActionData With {
            .TaskActionUID = Guid.NewGuid, .TaskUID = _task.TaskUID, .EditorUID = _employmentUID,
            .Day = Date.Now.Date, .Step = If(_actions.Count = 0, 1, _actions.Max(Function(x) x.Step) + 1)}
        ' The action is added to the repository as well as the list, and the task is marked
        ' unsaved.
        _repository.Actions.Add(action)
        _actions.Add(action)
        SelectedAction = action
        TaskHasUnsavedChanges = True
    End Sub

    Private Function CanCreateAction() As Boolean
        Return _task IsNot Nothing
    End Function

#End Region

End Class

End Namespace
