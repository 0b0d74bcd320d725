' Keeps pending inserts, updates and deletions of duty strokes in memory and writes them to the
' ADR_Arbeitswege table through an Entity Framework context created by the injected factory. Add,
' MarkAsChanged and Delete only record entries in three sets. SaveChanges turns those sets into
' tracked entity changes, commits them and clears the sets. The read methods lay the pending
' in-memory state over the database rows, so callers see unsaved edits.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.EmployeesAdministration.Employment

Namespace EmployeesAdministration.Employment

Public Class DutyStrokeRepository
    Implements IDutyStrokeRepository

    ''' <summary>
    ''' Invoked once per save and once per read, so each operation gets its own context, which is
    ''' disposed when that operation ends.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _changed As New HashSet(Of DutyStroke)
    ''' <summary>
    ''' Deletions are held by UID only, because a stub entity with just the key is enough to delete
    ''' the row.
    ''' </summary>
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of DutyStroke)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(dutyStroke As DutyStroke) Implements IDutyStrokeRepository.Add
        If dutyStroke IsNot Nothing AndAlso Not _added.Contains(dutyStroke) Then _added.Add(dutyStroke)
    End Sub

    ''' <summary>
    ''' A stroke that is still pending as an add is simply dropped, so nothing reaches the database.
    ''' Any other stroke has its UID queued for deletion. In both cases a pending update is
    ''' discarded.
    ''' </summary>
    Public Sub Delete(dutyStroke As DutyStroke) Implements IDutyStrokeRepository.Delete
        If dutyStroke IsNot Nothing Then
            If _added.Contains(dutyStroke) Then
                _added.Remove(dutyStroke)
            Else
                _deleted.Add(dutyStroke.DutyStrokeUID)
            End If
            _changed.Remove(dutyStroke)
        End If
    End Sub

    Public Sub MarkAsChanged(dutyStroke As DutyStroke) Implements IDutyStrokeRepository.MarkAsChanged
        If dutyStroke IsNot Nothing AndAlso Not _changed.Contains(dutyStroke) Then _changed.Add(dutyStroke)
    End Sub

    Public Sub ClearChanges() Implements IDutyStrokeRepository.ClearChanges
        _added.Clear()
        _changed.Clear()
        _deleted.Clear()
    End Sub

    ''' <summary>
    ''' The sets are cleared only after context.SaveChanges returns, so if the commit throws, the
    ''' pending changes stay queued for another attempt.
    ''' </summary>
    Public Sub SaveChanges() Implements IDutyStrokeRepository.SaveChanges
        Using context As Entities = _contextFactory.Invoke
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages changes into a caller-supplied context without committing or clearing. The caller
    ''' must commit and then call ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then SaveChangedDutyStrokes(context)
        If _deleted.Count > 0 Then SaveDeletedDutyStrokes(context)
        If _added.Count > 0 Then SaveNewDutyStrokes(context)
    End Sub

    Private Sub SaveChangedDutyStrokes(context As Entities)
        Dim updateUIDs = _changed.Select(Function(x) x.DutyStrokeUID)
        ' Loads all rows to update in one query, keyed by UID. A changed stroke with no matching
        ' row is silently skipped.
        Dim updateEntities = context.ADR_ArbeitswegeSet.Where(Function(x) updateUIDs.Contains(x.ArbeitswegUID)).ToDictionary(Function(x) x.ArbeitswegUID, Function(x) x)
        Dim update As ADR_Arbeitswege = Nothing
        For Each t In _changed
            If updateEntities.TryGetValue(t.DutyStrokeUID, update) Then
                update.BeschäftigungUID = t.EmploymentUID
                update.BetriebUID = t.CompanyUID
                update.Strecke = t.Distance
                update.GültigAb = t.ValidFrom
                update.GültigBis = t.ValidUntil
            End If
        Next
    End Sub

    Private Sub SaveDeletedDutyStrokes(context As Entities)
        ' The stubs carry only the key and are attached in the Deleted state, so no row is loaded
        ' before the delete.
        Dim deleteEntities = _deleted.Select(Function(d) New ADR_Arbeitswege() With {.ArbeitswegUID = d})
        For Each deleteEntity In deleteEntities
            context.Entry(deleteEntity).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewDutyStrokes(context As Entities)
        Dim newEntities = _added.Select(Function(t) New ADR_Arbeitswege() With {.ArbeitswegUID = t.DutyStrokeUID,
                                                                                .BeschäftigungUID = t.EmploymentUID,
                                                                                .BetriebUID = t.CompanyUID,
                                                                                .Strecke = t.Distance,
                                                                                .GültigAb = t.ValidFrom,
                                                                                .GültigBis = t.ValidUntil})
        context.ADR_ArbeitswegeSet.AddRange(newEntities)
    End Sub

    Public Function GetDutyStroke(dutyStrokeUID As Guid) As DutyStroke Implements IDutyStrokeRepository.GetDutyStroke
        ' Pending strokes take precedence. A UID queued for deletion and not pending returns
        ' Nothing without querying the database.
        Dim dutyStroke = _changed.Union(_added).Where(Function(x) x.DutyStrokeUID = dutyStrokeUID).FirstOrDefault
        If dutyStroke Is Nothing AndAlso Not _deleted.Contains(dutyStrokeUID) Then
            Using context = _contextFactory.Invoke.SetAsReadOnly
                dutyStroke = GetDutyStrokes(context).FirstOrDefault(Function(x) x.DutyStrokeUID = dutyStrokeUID)
            End Using
        End If
        Return dutyStroke
    End Function

    Public Function GetDutyStrokes(employmentUID As Guid) As List(Of DutyStroke) Implements IDutyStrokeRepository.GetDutyStrokes
        Using context = _contextFactory.Invoke.SetAsReadOnly
            Dim overridden = _changed.Union(_added).Where(Function(x) x.EmploymentUID = employmentUID)
            Dim overriddenIDs = overridden.Select(Function(x) x.DutyStrokeUID).Distinct.ToList
            ' Database rows replaced by pending strokes are filtered in SQL. After ToList, deleted
            ' UIDs are removed in memory, and then the pending strokes are appended. Example: the
            ' database holds A and B, A was changed, B was deleted and C was added, so the result
            ' is the pending A plus C.
            Return GetDutyStrokes(context).Where(Function(t) t.EmploymentUID = employmentUID AndAlso Not overriddenIDs.Contains(t.DutyStrokeUID)).ToList.Where(Function(t) Not _deleted.Contains(t.DutyStrokeUID)).Union(overridden).ToList
        End Using
    End Function

    ''' <summary>
    ''' Returns an unexecuted query, so callers' Where and FirstOrDefault run in SQL. The company
    ''' name and color come from the FST_Betriebe navigation.
    ''' </summary>
    Private Function GetDutyStrokes(context As Entities) As IQueryable(Of DutyStroke)
        Return context.ADR_ArbeitswegeSet.Select(Of DutyStroke)(Function(t) New DutyStroke() With {
                .DutyStrokeUID = t.ArbeitswegUID,
                .EmploymentUID = t.BeschäftigungUID,
                .CompanyUID = t.BetriebUID,
                .Company = t.FST_Betriebe.Bezeichnung,
                .CompanyColor = t.FST_Betriebe.Farbe,
                .Distance = t.Strecke,
                .ValidFrom = t.GültigAb,
                .ValidUntil = t.GültigBis
            })
    End Function

End Class

End Namespace
