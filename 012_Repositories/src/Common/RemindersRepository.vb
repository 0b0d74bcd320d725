' Buffers reminder inserts, edits and deletions in memory and writes them to the HumanResources
' entities in one batch. Three sets hold the pending work, and Add, MarkAsChanged and Delete move
' reminders between them. GetReminder checks those sets before it queries a fresh context.
' SaveChanges opens a context from the factory, stages updates, then deletions, then inserts,
' commits them, and empties the sets.
Imports System.Data.Entity
Imports Lorvator.DataModels
Imports Models.Common

Namespace Common

    Public Class RemindersRepository
        Implements IRemindersRepository

        ''' <summary>
        ''' The factory is called for each database lookup and each save, and every context it
        ''' returns is disposed right after use.
        ''' </summary>
        Private _contextFactory As Func(Of HumanResources.Entities)

        Private _changedReminders As New HashSet(Of Reminder)
        ''' <summary>
        ''' Deletions keep only the UID, because rows are matched by UID when the changes are saved.
        ''' </summary>
        Private _deletedReminders As New HashSet(Of Guid)
        Private _newReminders As New HashSet(Of Reminder)

        Public Sub New(ByVal contextFactory As Func(Of HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        Public Sub Add(ByVal reminder As Reminder) Implements IRemindersRepository.Add
            If reminder Is Nothing OrElse _newReminders.Contains(reminder) Then Return

            _newReminders.Add(reminder)
        End Sub

        Public Sub Delete(ByVal reminder As Reminder) Implements IRemindersRepository.Delete
            If reminder Is Nothing Then Return

            ' A reminder that was never saved is just taken out of the pending inserts, so no
            ' delete is issued for a row that doesn't exist.
            If _newReminders.Contains(reminder) Then
                _newReminders.Remove(reminder)
            Else
                _deletedReminders.Add(reminder.ReminderUID)
            End If

            ' This drops any queued update for a row that is about to be removed.
            _changedReminders.Remove(reminder)
        End Sub

        Public Sub MarkAsChanged(ByVal reminder As Reminder) Implements IRemindersRepository.MarkAsChanged
            ' New reminders are skipped because their insert already carries their current values.
            If reminder Is Nothing OrElse _changedReminders.Contains(reminder) OrElse _newReminders.Contains(reminder) Then Return

            _changedReminders.Add(reminder)
        End Sub

        Public Function GetReminder(ByVal linkType As HumanResourcesEnums.ErinnerungenLinkTypen, ByVal linkUID As Guid, ByVal employmentUID As Guid) As Reminder Implements IRemindersRepository.GetReminder
            Dim predicate = Function(x As Reminder) x.LinkType = linkType AndAlso x.LinkUID = linkUID AndAlso x.EmploymentUID = employmentUID

            ' Unsaved reminders are checked first, changed ones before new ones, so callers see
            ' their own pending edits rather than the stored row.
            Dim reminder = _changedReminders.FirstOrDefault(predicate)
            If reminder Is Nothing Then reminder = _newReminders.FirstOrDefault(predicate)

            If reminder Is Nothing Then
                Using context = _contextFactory()
                    ' Reminders deleted but not yet saved are filtered out, so they look gone
                    ' before the commit.
                    reminder = GetReminders(context).Where(Function(x) Not _deletedReminders.Contains(x.ReminderUID)).FirstOrDefault(predicate)
                End Using
            End If

            Return reminder
        End Function

        ''' <summary>
        ''' The projection runs inside the query, so filters added by callers are applied by the
        ''' database. The resulting objects are not tracked, and edits to them are only saved after
        ''' MarkAsChanged.
        ''' </summary>
        Private Function GetReminders(ByVal context As HumanResources.Entities) As IQueryable(Of Reminder)
            Return context.ErinnerungenSet.Select(Function(x) New Reminder With {
                .EmploymentUID = x.BeschäftigungUID,
                .FirstRemindedAt = x.ErsteErinnerungAm,
                .LinkType = x.LinkTyp,
                .LinkUID = x.LinkUID,
                .NotifyLevel = x.NotifyLevel,
                .RemindAt = x.ErinnerungAm,
                .ReminderUID = x.ErinnerungUID
            })
        End Function

        Public Sub ClearChanges() Implements IRemindersRepository.ClearChanges
            _changedReminders.Clear()
            _deletedReminders.Clear()
            _newReminders.Clear()
        End Sub

        Public Sub SaveChanges() Implements IRemindersRepository.SaveChanges
            ' When nothing is pending, no context is created.
            If _changedReminders.Count = 0 AndAlso _deletedReminders.Count = 0 AndAlso _newReminders.Count = 0 Then Return

            Using context = _contextFactory()
                SaveChanges(context)

                context.SaveChanges()

                ' The sets are cleared only after the commit succeeds, so if context.SaveChanges
                ' throws, the pending changes remain for a retry.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' This stages the changes on the caller's context without committing or clearing. The
        ''' caller must commit and call ClearChanges, or a later save would stage the same changes
        ''' again.
        ''' </summary>
        Public Sub SaveChanges(ByVal context As HumanResources.Entities)
            If _changedReminders.Count > 0 Then SaveChangedReminders(context)
            If _deletedReminders.Count > 0 Then SaveDeletedReminders(context)
            If _newReminders.Count > 0 Then SaveNewReminders(context)
        End Sub

        Private Sub SaveChangedReminders(ByVal context As HumanResources.Entities)
            Dim ids = _changedReminders.Select(Function(x) x.ReminderUID)

            ' All changed rows are loaded in one query keyed by UID. A changed reminder whose row
            ' no longer exists finds no entry and is skipped.
            Dim allChangedReminders = context.ErinnerungenSet.Where(Function(x) ids.Contains(x.ErinnerungUID)).ToDictionary(Function(x) x.ErinnerungUID, Function(x) x)
            Dim reminder As HumanResources.Erinnerungen = Nothing

            For Each changedReminder In _changedReminders
                If allChangedReminders.TryGetValue(changedReminder.ReminderUID, reminder) Then
                    reminder.BeschäftigungUID = changedReminder.EmploymentUID
                    reminder.ErinnerungAm = changedReminder.RemindAt
                    reminder.ErsteErinnerungAm = changedReminder.FirstRemindedAt
                    reminder.LinkTyp = changedReminder.LinkType
                    reminder.LinkUID = changedReminder.LinkUID
                    reminder.NotifyLevel = changedReminder.NotifyLevel
                End If
            Next
        End Sub

        Private Sub SaveDeletedReminders(ByVal context As HumanResources.Entities)
            context.ErinnerungenSet.RemoveRange(context.ErinnerungenSet.Where(Function(x) _deletedReminders.Contains(x.ErinnerungUID)).ToList())
        End Sub

        Private Sub SaveNewReminders(ByVal context As HumanResources.Entities)
            Dim reminders = _newReminders.Select(Function(x) New HumanResources.Erinnerungen() With {
                .BeschäftigungUID = x.EmploymentUID,
                .ErinnerungAm = x.RemindAt,
                .ErinnerungUID = x.ReminderUID,
                .ErsteErinnerungAm = x.FirstRemindedAt,
                .LinkTyp = x.LinkType,
                .LinkUID = x.LinkUID,
                .NotifyLevel = x.NotifyLevel
            })
            ' The inserted rows reuse each reminder's own UID, so a later Delete or MarkAsChanged
            ' by UID matches them.
            context.ErinnerungenSet.AddRange(reminders)
        End Sub

    End Class

End Namespace
