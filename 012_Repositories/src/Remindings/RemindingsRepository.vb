Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Remindings

Namespace Remindings

    ''' <summary>
    ''' The remindings (Erinnerungen) of the employments. A reminding is read when the employment
    ''' logged it as shown (NotificationsProtokolle, linked to the reminding) at or after the time
    ''' it fell due; reminding again moves that time, so the reminding is unread until it is read
    ''' anew. All changes wait for SaveChanges.
    ''' </summary>
    <RepositoryComponent>
    Public Class RemindingsRepository
        Implements IRemindingsRepository, IDataComponent

        ''' <summary>
        ''' Every read and the parameterless SaveChanges take a fresh context from this factory and
        ''' dispose it before returning; SaveChanges(context) works on the caller's context instead.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Stored remindings with unsaved edits. Reads show these objects in place of their stored
        ''' rows, and SaveChanges copies their values onto those rows.
        ''' </summary>
        Private ReadOnly _changedRemindings As New HashSet(Of Reminding)
        ''' <summary>
        ''' Keys of stored remindings queued for deletion. Reads leave their rows out, and
        ''' SaveChanges removes those rows.
        ''' </summary>
        Private ReadOnly _deletedRemindings As New HashSet(Of Guid)
        ''' <summary>
        ''' Remindings not yet stored. Reads include them and SaveChanges inserts them;
        ''' MarkRemindingAsChanged ignores them, so each is written once, as an insert carrying its
        ''' current values.
        ''' </summary>
        Private ReadOnly _newRemindings As New HashSet(Of Reminding)
        ''' <summary>
        ''' Read marks that SaveChanges inserts as log rows; until then they exist only here.
        ''' </summary>
        Private ReadOnly _readRemindings As New List(Of NotificationsProtokolle)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub AddReadMark(reminding As Reminding) Implements IRemindingsRepository.AddReadMark
            ' A reminding that is already read gets no second log row, and Nothing is ignored.
            If reminding Is Nothing OrElse reminding.IsRead Then Return
            reminding.IsRead = True
            ' The mark's time decides whether it counts: a log row makes the reminding read while
            ' its NotificationZeitpunkt is at or after RemindAt. Example: due 09:00 and marked
            ' 09:30, it is read; if RemindAgain later moves it to 10:00, the 09:30 row no longer
            ' counts.
            _readRemindings.Add(New NotificationsProtokolle With {.EintragUID = Guid.NewGuid(), .BeschäftigungUID = reminding.EmploymentId,
                .LinkUID = reminding.RemindingUID, .LinkTyp = reminding.LinkTyp, .Hinweistyp = reminding.RemindingLevel, .NotificationZeitpunkt = Date.Now})
        End Sub

        Public Sub RemindAgain(reminding As Reminding, time As Date) Implements IRemindingsRepository.RemindAgain
            If reminding Is Nothing Then Return
            ' Moving the due time past every existing log row makes the stored reminding unread
            ' again, so IsRead is reset to match what reads will compute after saving.
            reminding.RemindAt = time
            reminding.IsRead = False
            ' Queues the new time for saving; a reminding still in the new set is skipped there
            ' and is inserted with this time instead.
            MarkRemindingAsChanged(reminding)
        End Sub

        Public Function GetRemindings(employmentId As Guid, Optional deadline As Date? = Nothing, Optional getReadRemindings As Boolean = False) As IEnumerable(Of Reminding) Implements IRemindingsRepository.GetRemindings
            ' A deadline of Nothing accepts any due time; otherwise, with a deadline of 12:00, a
            ' reminding due 11:00 passes and one due 13:00 does not. Read remindings are left out
            ' unless getReadRemindings is True.
            Return GetRemindings(Function(x) x.EmploymentId = employmentId AndAlso (Not deadline.HasValue OrElse x.RemindAt <= deadline.Value) AndAlso (getReadRemindings OrElse Not x.IsRead))
        End Function

        Public Function GetRemindings(employmentId As Guid, linkType As NotificationLinkTyp, linkId As Guid) As IEnumerable(Of Reminding) Implements IRemindingsRepository.GetRemindings
            ' Every reminding of the employment tied to one linked item, read or not and whatever
            ' its due time.
            Return GetRemindings(Function(x) x.EmploymentId = employmentId AndAlso x.LinkTyp = linkType AndAlso x.LinkUID = linkId)
        End Function

        ''' <summary>
        ''' The stored remindings that match, with the unsaved ones in place of their rows.
        ''' </summary>
        Private Function GetRemindings(filter As Expressions.Expression(Of Func(Of Reminding, Boolean))) As IEnumerable(Of Reminding)
            ' The result is fully materialized with ToList before the context is disposed, so
            ' callers never enumerate against a closed context.
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' The keys of changed and deleted remindings. Dropping their stored rows makes a
                ' changed reminding appear once, with its unsaved values, and keeps a deleted one
                ' out.
                Dim pending = _changedRemindings.Select(Function(x) x.RemindingUID).Union(_deletedRemindings).ToList()
                ' The filter is applied to the projected query, so it runs in the database against
                ' the mapped values and the computed IsRead.
                Dim result = GetRemindings(context).Where(Function(x) Not pending.Contains(x.RemindingUID)).Where(filter).ToList()
                ' The same filter expression is run in memory over the changed and new objects; a
                ' removed new reminding is no longer in either set.
                result.AddRange(_changedRemindings.Union(_newRemindings).AsQueryable().Where(filter))
                ' Stored and pending remindings are merged and ordered by due time, earliest
                ' first.
                Return result.OrderBy(Function(x) x.RemindAt).ToList()
            End Using
        End Function

        Private Function GetRemindings(context As Entities) As IQueryable(Of Reminding)
            ' Both RemindingUID and ReminderId take the row key. IsRead is true when any log row
            ' links this reminding, belongs to the same employment and is not older than
            ' ErinnerungAm.
            Return From x In context.ErinnerungenSet
                   Select New Reminding With {
                       .RemindingUID = x.ErinnerungUID,
                       .ReminderId = x.ErinnerungUID,
                       .EmploymentId = x.BeschäftigungUID,
                       .EmploymentName = x.ADR_Beschäftigungen.ADR.Rufname,
                       .LinkTyp = x.LinkTyp,
                       .LinkUID = x.LinkUID,
                       .RemindAt = x.ErinnerungAm,
                       .RemindingLevel = x.NotifyLevel,
                       .IsRead = context.NotificationsProtokolleSet.Any(Function(p) p.LinkUID = x.ErinnerungUID AndAlso p.BeschäftigungUID = x.BeschäftigungUID AndAlso
                                                                           p.NotificationZeitpunkt >= x.ErinnerungAm)}
        End Function

        Public Sub AddReminding(reminding As Reminding) Implements IRemindingsRepository.AddReminding
            ' No check against stored rows; the reminding is inserted on save.
            If reminding IsNot Nothing Then _newRemindings.Add(reminding)
        End Sub

        Public Sub RemoveReminding(reminding As Reminding) Implements IRemindingsRepository.RemoveReminding
            If reminding Is Nothing Then Return
            ' A reminding that was only added is simply forgotten; any other has its key queued
            ' for deletion.
            If Not _newRemindings.Remove(reminding) Then _deletedRemindings.Add(reminding.RemindingUID)
            ' Also dropped from the changed set, so no update is staged for a row that is being
            ' deleted.
            _changedRemindings.Remove(reminding)
        End Sub

        Public Sub MarkRemindingAsChanged(reminding As Reminding) Implements IRemindingsRepository.MarkRemindingAsChanged
            ' New remindings are not tracked as changed, because their insert already writes their
            ' current values.
            If reminding IsNot Nothing AndAlso Not _newRemindings.Contains(reminding) Then _changedRemindings.Add(reminding)
        End Sub

        Public Sub ClearChanges() Implements IRemindingsRepository.ClearChanges, IRepository.ClearChanges
            ' Discards every pending change without writing it; the Reminding objects keep
            ' whatever values were set on them.
            _changedRemindings.Clear()
            _deletedRemindings.Clear()
            _newRemindings.Clear()
            _readRemindings.Clear()
        End Sub

        Public Sub SaveChanges() Implements IRemindingsRepository.SaveChanges, IRepository.SaveChanges
            Using context = _contextFactory()
                SaveChanges(context)
                ' The pending sets are cleared only after the context has saved; if saving throws,
                ' they stay queued and can be saved again.
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' Only stages the changes on the shared context; the pending sets stay until the
            ' caller clears them.
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Stages the pending changes in the caller's context, which the caller saves. A new
        ''' reminding is first due when it is created.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            Dim changedIds = _changedRemindings.Select(Function(x) x.RemindingUID).ToList()
            ' The rows of all changed remindings are loaded in one query and indexed by key.
            Dim stored = context.ErinnerungenSet.Where(Function(x) changedIds.Contains(x.ErinnerungUID)).ToDictionary(Function(x) x.ErinnerungUID)
            Dim row As Erinnerungen = Nothing
            For Each reminding In _changedRemindings
                ' A changed reminding whose row no longer exists is skipped.
                If stored.TryGetValue(reminding.RemindingUID, row) Then
                    ' Only the due time, level and link are copied; the employment stays as
                    ' stored.
                    row.ErinnerungAm = reminding.RemindAt
                    row.NotifyLevel = reminding.RemindingLevel
                    row.LinkTyp = reminding.LinkTyp
                    row.LinkUID = reminding.LinkUID
                End If
            Next
            ' The rows to delete are loaded first and then removed as a range.
            If _deletedRemindings.Count > 0 Then context.ErinnerungenSet.RemoveRange(context.ErinnerungenSet.Where(Function(x) _deletedRemindings.Contains(x.ErinnerungUID)).ToList())
            For Each reminding In _newRemindings
                ' A reminding without a key gets one now, and it is written back onto the object,
                ' so after the save callers see the stored key in both RemindingUID and
                ' ReminderId.
                If reminding.RemindingUID = Guid.Empty Then reminding.RemindingUID = Guid.NewGuid()
                reminding.ReminderId = reminding.RemindingUID
                ' ErsteErinnerungAm is set only here, on insert. Updates later change only
                ' ErinnerungAm, so it keeps the first due time.
                context.ErinnerungenSet.Add(New Erinnerungen With {.ErinnerungUID = reminding.RemindingUID, .BeschäftigungUID = reminding.EmploymentId,
                    .LinkTyp = reminding.LinkTyp, .LinkUID = reminding.LinkUID, .ErinnerungAm = reminding.RemindAt, .ErsteErinnerungAm = reminding.RemindAt,
                    .NotifyLevel = reminding.RemindingLevel})
            Next
            ' The log rows from AddReadMark are inserted with the keys and times they were given
            ' when the marks were taken.
            context.NotificationsProtokolleSet.AddRange(_readRemindings)
        End Sub

    End Class

End Namespace
