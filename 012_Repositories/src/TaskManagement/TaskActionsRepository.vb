' Buffers additions, edits and deletions of task actions in memory and applies them to an Entity
' Framework context only when one is handed to SaveChanges. Add, MarkAsChanged and Delete sort
' each item into one of three sets. GetTaskActions merges stored rows with these buffers so
' readers see pending edits before they are saved. SaveChanges(Entities) only stages updates,
' removals and inserts on the given context and never empties the sets; ClearChanges does that,
' and the parameterless SaveChanges does nothing.
#Region "Imports"

Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.TaskManagement

#End Region

Namespace TaskManagement

    ''' <summary>
    ''' Implements <see cref="ITaskActionsRepository"/>.
    ''' </summary>
    <RepositoryComponent>
    Partial Public Class TaskActionsRepository
        Implements ITaskActionsRepository, IDataComponent

#Region "Fields"

        ''' <summary>
        ''' Opens a short-lived context for each read in GetTaskActions; saving uses a context
        ''' passed in by the caller instead.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Private _changedActions As New HashSet(Of TaskActionData)
        ''' <summary>
        ''' Holds keys only, because removal needs nothing but the TaskActionUID.
        ''' </summary>
        Private _deletedActions As New HashSet(Of Guid)
        ''' <summary>
        ''' Items here are kept out of _changedActions by MarkAsChanged, since an insert already
        ''' writes every field.
        ''' </summary>
        Private _newActions As New HashSet(Of TaskActionData)

#End Region

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

            _contextFactory = contextFactory
        End Sub

        Public Sub Add(action As TaskActionData) Implements ITaskActionsRepository.Add
            ' Null and already-added items are ignored.
            If action IsNot Nothing AndAlso Not _newActions.Contains(action) Then _newActions.Add(action)
        End Sub

        Public Sub Delete(action As TaskActionData) Implements ITaskActionsRepository.Delete
            If action IsNot Nothing Then
                ' An unsaved item is simply dropped, so nothing reaches the database; a stored one
                ' has its UID queued for removal.
                If _newActions.Contains(action) Then
                    _newActions.Remove(action)
                Else
                    _deletedActions.Add(action.TaskActionUID)
                End If

                ' Stops a pending update from being applied to a row that is being deleted, and
                ' stops GetTaskActions from still showing it.
                _changedActions.Remove(action)
            End If
        End Sub

        Public Sub MarkAsChanged(action As TaskActionData) Implements ITaskActionsRepository.MarkAsChanged
            If action IsNot Nothing AndAlso Not _changedActions.Contains(action) AndAlso Not _newActions.Contains(action) Then
                _changedActions.Add(action)
            End If
        End Sub

        Public Function GetTaskActions(taskId As Guid) As IEnumerable(Of TaskActionData) Implements ITaskActionsRepository.GetTaskActions
            Using context = _contextFactory()
                ' Stored rows that have a buffered edit or a pending deletion are left out. For
                ' example, if stored action A was edited in memory, its UID is excluded here and
                ' the edited copy is appended below, so A appears once, with its new values.
                Dim excludedActionUIDs = _changedActions.Select(Function(x) x.TaskActionUID).Union(_deletedActions)

                ' The list is filled inside the Using block so the query runs before the context
                ' is disposed.
                Dim freshActions As New List(Of TaskActionData)(
                    GetActions(context).Where(Function(action) action.TaskUID = taskId AndAlso Not excludedActionUIDs.Contains(action.TaskActionUID))
                )

                ' Pending edits and unsaved items for this task follow the stored rows in the
                ' result.
                Dim displayedChangedActions = From action In _changedActions.Union(_newActions)
                                              Where action.TaskUID = taskId

                freshActions.AddRange(displayedChangedActions)
                Return freshActions
            End Using
        End Function

        Public Sub ClearChanges() Implements ITaskActionsRepository.ClearChanges, IRepository.ClearChanges
            _changedActions.Clear()
            _deletedActions.Clear()
            _newActions.Clear()
        End Sub

        Public Sub SaveChanges() Implements IRepository.SaveChanges
            ' nothing to do, context will do it
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Updates, then deletions, then inserts; each step only stages changes on the context.
            If _changedActions.Count > 0 Then SaveChangedActions(context)
            If _deletedActions.Count > 0 Then SaveDeletedActions(context)
            If _newActions.Count > 0 Then SaveNewActions(context)
        End Sub

        Private Sub SaveChangedActions(context As Entities)
            Dim actionUIDs = From act In _changedActions
                             Select act.TaskActionUID

            ' Loads the entities for all edited items in one query, keyed by UID.
            Dim existingActions = context.TaskActionsSet _
                                         .Where(Function(x) actionUIDs.Contains(x.TaskActionUID)) _
                                         .ToDictionary(Function(x) x.TaskActionUID, Function(x) x)

            Dim action As TaskActions = Nothing
            For Each dayModel In _changedActions
                ' Edited items whose row no longer exists are skipped without error.
                If existingActions.TryGetValue(dayModel.TaskActionUID, action) Then
                    ' Every field except TaskActionUID is copied onto the tracked entity, so the
                    ' context's own save writes the update.
                    action.BearbeiterUID = dayModel.EditorUID
                    action.Bearbeitungsbeginn = dayModel.WorkStart
                    action.Bearbeitungsende = dayModel.WorkEnd
                    action.Dauer = dayModel.Duration
                    action.Erinnerung = dayModel.ReminderAt
                    action.Erinnerungstyp = dayModel.ReminderType
                    action.Fälligkeit = dayModel.Day
                    action.Status = dayModel.State
                    action.Step = dayModel.Step
                    action.TaskUID = dayModel.TaskUID
                    action.Text = dayModel.Text
                    action.Titel = dayModel.Title
                    action.TypeUID = dayModel.TypeUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedActions(context As Entities)
            ' The rows are loaded first because RemoveRange works on entities, not keys.
            context.TaskActionsSet.RemoveRange(context.TaskActionsSet.Where(Function(x) _deletedActions.Contains(x.TaskActionUID)).ToList())
        End Sub

        Private Sub SaveNewActions(context As Entities)
            ' The projection is lazy; AddRange enumerates it once, and each entity keeps the
            ' item's own TaskActionUID.
            Dim newEntities = _newActions.Select(Function(action) New TaskActions With {
                .BearbeiterUID = action.EditorUID,
                .Bearbeitungsbeginn = action.WorkStart,
                .Bearbeitungsende = action.WorkEnd,
                .Dauer = action.Duration,
                .Erinnerung = action.ReminderAt,
                .Erinnerungstyp = action.ReminderType,
                .Fälligkeit = action.Day,
                .Status = action.State,
                .Step = action.Step,
                .TaskActionUID = action.TaskActionUID,
                .TaskUID = action.TaskUID,
                .Text = action.Text,
                .Titel = action.Title,
                .TypeUID = action.TypeUID
            })

            context.TaskActionsSet.AddRange(newEntities)
        End Sub

        ''' <summary>
        ''' The stored rows as TaskActionData items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetActions(context As Entities) As IQueryable(Of TaskActionData)
            ' Reverses the field mapping used by SaveNewActions, so a saved item reads back with
            ' the same values.
            Return context.TaskActionsSet.Select(Function(x) New TaskActionData With {
                .EditorUID = x.BearbeiterUID,
                .WorkStart = x.Bearbeitungsbeginn,
                .WorkEnd = x.Bearbeitungsende,
                .Duration = x.Dauer,
                .ReminderAt = x.Erinnerung,
                .ReminderType = x.Erinnerungstyp,
                .Day = x.Fälligkeit,
                .State = x.Status,
                .Step = x.Step,
                .TaskActionUID = x.TaskActionUID,
                .TaskUID = x.TaskUID,
                .Text = x.Text,
                .Title = x.Titel,
                .TypeUID = x.TypeUID})
        End Function

    End Class

End Namespace
