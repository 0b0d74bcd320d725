' Keeps a pending change list of customer actions on top of a store reached through a context
' factory, and applies it on save. Add, MarkAsChanged and Delete only record actions in three
' in-memory sets; nothing touches the store until SaveChanges. GetActions merges the store with
' these sets, so callers see their unsaved edits. SaveChanges applies updates, then deletions,
' then inserts in one context, commits, and only then empties the sets.
Imports Models.CustomerManagement
Imports Lorvator.DataModels.HumanResources

Namespace CustomerManagement
    Public Class CustomerActionsRepository
        Implements ICustomerActionsRepository

        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Membership in these sets follows CustomerAction's own equality, so adding or marking the
        ''' same action twice has no effect.
        ''' </summary>
        Private ReadOnly _changedActions As New HashSet(Of CustomerAction)
        ''' <summary>
        ''' Deletions keep only the id, because that is all the store needs to find the row.
        ''' </summary>
        Private ReadOnly _deletedActions As New HashSet(Of Guid)
        Private ReadOnly _newActions As New HashSet(Of CustomerAction)
        Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(action As CustomerAction) Implements ICustomerActionsRepository.Add
            If action Is Nothing OrElse _newActions.Contains(action) Then Return
            _newActions.Add(action)
        End Sub

        Public Sub Delete(action As CustomerAction) Implements ICustomerActionsRepository.Delete
            If action Is Nothing Then Return

            ' An action added and deleted before any save is simply dropped and never reaches the
            ' store, so no delete is recorded for it.
            If _newActions.Contains(action) Then
                _newActions.Remove(action)
            Else
                _deletedActions.Add(action.ActionUID)
            End If

            ' Removing it from the changed set keeps a deleted action from being written back or
            ' shown again by GetActions.
            _changedActions.Remove(action)
        End Sub

        Public Sub MarkAsChanged(action As CustomerAction) Implements ICustomerActionsRepository.MarkAsChanged
            If action Is Nothing OrElse _changedActions.Contains(action) Then Return
            _changedActions.Add(action)
        End Sub

        ''' <summary>
        ''' The stored actions with their category and group, where pending edits replace the stored
        ''' rows, deleted ones are left out and new ones are added.
        ''' </summary>
        Public Function GetActions() As IEnumerable(Of CustomerAction) Implements ICustomerActionsRepository.GetActions
            ' Rows for changed or deleted ids are left out of the query; changed ones come back
            ' from memory on the line after it.
            Dim excluded = _changedActions.Select(Function(x) x.ActionUID).Union(_deletedActions).ToList()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                Dim actions = context.KundenaktionenSet.Where(Function(x) Not excluded.Contains(x.AktionUID)).Select(Function(x) New CustomerAction With {
                    .ActionUID = x.AktionUID, .Name = x.Bezeichnung, .Day = x.Datum, .CategoryUID = x.KategorieUID, .GroupUID = x.GruppeUID,
                    .CategoryName = x.Kategorien.Bezeichnung, .CategoryShortname = x.Kategorien.Kürzel, .CategoryColor = If(x.Kategorien Is Nothing, 0, x.Kategorien.Farbe),
                    .GroupName = x.Gruppen.Bezeichnung, .GroupColor = If(x.Gruppen Is Nothing, 0, x.Gruppen.Farbe)}).ToList()
                ' The union skips an action that is both new and marked as changed, so it appears
                ' only once.
                actions.AddRange(_changedActions.Union(_newActions))
                Return actions
            End Using
        End Function

        Public Sub ClearChanges() Implements ICustomerActionsRepository.ClearChanges
            _changedActions.Clear()
            _deletedActions.Clear()
            _newActions.Clear()
        End Sub

        Public Sub SaveChanges() Implements ICustomerActionsRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                context.Database.Connection.Open()
                ' If any step before context.SaveChanges throws, ClearChanges is skipped and the
                ' pending sets stay intact for a retry.
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages changes into a context the caller supplies without committing or clearing; the
        ''' caller must save that context and then call ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedActions.Count > 0 Then SaveChangedActions(context)
            If _deletedActions.Count > 0 Then SaveDeletedActions(context)
            If _newActions.Count > 0 Then SaveNewActions(context)
        End Sub

        Private Sub SaveChangedActions(context As Entities)
            Dim changed = _changedActions.Select(Function(x) x.ActionUID)

            Dim dbActions = context.KundenaktionenSet.
                Where(Function(x) changed.Contains(x.AktionUID)).
                ToDictionary(Function(x) x.AktionUID, Function(x) x)

            Dim action As Kundenaktionen = Nothing
            For Each act In _changedActions
                ' Changed actions whose row no longer exists in the store are skipped without
                ' error.
                If dbActions.TryGetValue(act.ActionUID, action) Then
                    action.AktionUID = act.ActionUID
                    action.Bezeichnung = act.Name
                    action.Datum = act.Day
                    action.GruppeUID = act.GroupUID
                    action.KategorieUID = act.CategoryUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedActions(context As Entities)
            context.KundenaktionenSet.RemoveRange(context.
                                                  KundenaktionenSet.
                                                  Where(Function(x) _deletedActions.Contains(x.AktionUID)).
                                                  ToList())

        End Sub

        Private Sub SaveNewActions(context As Entities)
            ' The projection is lazy; AddRange enumerates it and builds the new rows there.
            Dim newActions = _newActions.
                Select(Function(x) New Kundenaktionen() With {
                    .AktionUID = x.ActionUID,
                    .Bezeichnung = x.Name,
                    .Datum = x.Day,
                    .GruppeUID = x.GroupUID,
                    .KategorieUID = x.CategoryUID
                })
            context.KundenaktionenSet.AddRange(newActions)
        End Sub

    End Class
End Namespace
