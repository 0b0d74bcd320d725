Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Models.Worktimes
Imports System.Data.Entity

Namespace Worktimes
''' <summary>
''' Holds a shift's added, changed and deleted entries in memory until SaveChanges. Reads merge
''' those pending entries with the stored rows. Changed and new entries are kept as objects, but
''' deletions are kept by Id only.
''' </summary>
Public Class PerformancesRepository
    Implements IWorktimePerformancesRepository

#Region "Fields"

    Private ReadOnly _changedEfforts As New HashSet(Of WorktimePerformance)
    Private ReadOnly _contextFactory As Func(Of Entities)
    Private ReadOnly _deletedEfforts As New HashSet(Of Guid)
    Private ReadOnly _newEfforts As New HashSet(Of WorktimePerformance)

#End Region

#Region "Constructors"

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

#End Region

#Region "Methods"

    Public Sub Add(effort As WorktimePerformance) Implements IWorktimePerformancesRepository.Add
        If effort IsNot Nothing AndAlso Not _newEfforts.Contains(effort) Then _newEfforts.Add(effort)
    End Sub

    ''' <summary>
    ''' An entry that was only added is dropped from the pending adds and never reaches the DB. Any
    ''' other entry is flagged by Id, even if no row exists; the delete then matches nothing.
    ''' </summary>
    Public Sub Delete(effort As WorktimePerformance) Implements IWorktimePerformancesRepository.Delete
        ' Only handle items that aren't already deleted
        If effort IsNot Nothing AndAlso Not _deletedEfforts.Contains(effort.Id) Then
            ' If this is a new effort -> delete it without touching the DB
            If _newEfforts.Contains(effort) Then
                _newEfforts.Remove(effort)
            Else ' Otherwise, flag it for deletion
                _deletedEfforts.Add(effort.Id)
            End If
            ' In any case, don’t modify this one anymore.
            _changedEfforts.Remove(effort)
        End If
    End Sub

    ''' <summary>
    ''' New entries are skipped because the insert reads their current values at save time anyway.
    ''' </summary>
    Public Sub MarkAsChanged(effort As WorktimePerformance) Implements IWorktimePerformancesRepository.MarkAsChanged
        ' Only handle existing and unchanged items
        If effort IsNot Nothing AndAlso Not _newEfforts.Contains(effort) AndAlso Not _deletedEfforts.Contains(effort.Id) AndAlso Not _changedEfforts.Contains(effort) Then _changedEfforts.Add(effort)
    End Sub

    ''' <summary>
    ''' Deleted entries never come back. A changed entry shows with its in-memory values, and is
    ''' listed under its new TimeId if that was changed.
    ''' </summary>
    Public Function GetWorktimeEfforts(timeId As Guid) As IList(Of WorktimePerformance) _
        Implements IWorktimePerformancesRepository.GetWorktimeEfforts
        ' Retrieve the efforts of stored DB items
        Dim dbEfforts = GetDbEfforts(Function(x) x.ZeitUID = timeId)
        ' Manipulate items by adding changed and new ones
        dbEfforts.AddRange(_changedEfforts.Where(Function(x) x.TimeId = timeId))
        ' Result order is DB rows first, then changed entries, then new ones.
        dbEfforts.AddRange(_newEfforts.Where(Function(x) x.TimeId = timeId))
        Return dbEfforts
    End Function

    ''' <summary>
    ''' The inner join drops any row whose LeistungstypUID has no match in TypenSet.
    ''' </summary>
    Private Function GetDbEfforts(query As Expressions.Expression(Of Func(Of ADR_Zeiten_Leistungen, Boolean))) _
        As List(Of WorktimePerformance)
        ' Retrieve the IDs of items that have been updated or deleted in this current context
        ' so they are not retrieved from the DB and converted again.
        Dim ignoredIds = _changedEfforts.Select(Function(x) x.Id).Union(_deletedEfforts).ToList()
        ' Retrieve items from DB
        Dim efforts As List(Of WorktimePerformance)
        ' The query must be materialized before the context is disposed at End Using.
        Using context = _contextFactory.Invoke()
            efforts =
                context.ADR_Zeiten_LeistungenSet _
                       .Where(query) _
                       .Where(Function(effort) Not ignoredIds.Contains(effort.LeistungUID)) _
                       .Join(context.TypenSet, _
                             Function(effort) effort.LeistungstypUID, _
                             Function(type) type.TypUID, _
                             Function(effort, type) New WorktimePerformance() _
                                                       With {.Amount = effort.Anzahl, _
                                                             .Factor = effort.Faktor, _
                                                             .Id = effort.LeistungUID, _
                                                             .Note = effort.Notiz, _
                                                             .TimeId = effort.ZeitUID, _
                                                             .TypeId = effort.LeistungstypUID, _
                                                             .TypeName = type.Bezeichnung}).ToList()
        End Using
        Return efforts
    End Function

    ''' <summary>
    ''' Discards pending work without touching the DB.
    ''' </summary>
    Public Sub ClearChanges() Implements IWorktimePerformancesRepository.ClearChanges
        ' Clear all changes by clearing the collections
        _changedEfforts.Clear()
        _deletedEfforts.Clear()
        _newEfforts.Clear()
    End Sub

    ''' <summary>
    ''' This only stages changes on the given context and never calls its SaveChanges, so the caller
    ''' commits. The pending sets stay filled until ClearChanges. Changed and deleted entries never
    ''' overlap, because Delete removes the entry from the changed set.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        ' Save all pending changes
        If _changedEfforts.Count > 0 Then SaveChangedEfforts(context)
        If _deletedEfforts.Count > 0 Then SaveDeletedEfforts(context)
        If _newEfforts.Count > 0 Then SaveNewEfforts(context)
    End Sub

    Private Sub SaveChangedEfforts(context As Entities)
        ' Get the IDs of changed items
        Dim changedIds = _changedEfforts.Select(Function(x) x.Id)
        ' Directly query the updated items from the DB
        Dim efforts = _
            context.ADR_Zeiten_LeistungenSet.Where(Function(x) changedIds.Contains(x.LeistungUID)) _
                   .ToDictionary(Function(x) x.LeistungUID,
                                 Function(x) x)
        ' Update the values of these items
        Dim effort As ADR_Zeiten_Leistungen = Nothing
        For Each changedEffort In _changedEfforts
            ' A changed entry whose row no longer exists is skipped.
            If efforts.TryGetValue(changedEffort.Id, effort) Then
                ' Rows loaded through this context are tracked, so setting their properties is
                ' enough for the caller's SaveChanges to write them.
                effort.Anzahl = changedEffort.Amount
                effort.Faktor = changedEffort.Factor
                effort.LeistungstypUID = changedEffort.TypeId
                effort.Notiz = changedEffort.Note
                effort.ZeitUID = changedEffort.TimeId
            End If
        Next
    End Sub

    Private Sub SaveDeletedEfforts(context As Entities)
        ' Rows are loaded first because RemoveRange needs tracked entities. IDs with no row are
        ' ignored.
        context.ADR_Zeiten_LeistungenSet _
               .RemoveRange(context.ADR_Zeiten_LeistungenSet.Where(Function(x) _deletedEfforts.Contains(x.LeistungUID)) _
                                   .ToList())
    End Sub

    ''' <summary>
    ''' The caller supplies the key through effort.Id. Select is lazy, and AddRange enumerates it
    ''' once.
    ''' </summary>
    Private Sub SaveNewEfforts(context As Entities)
        ' Create new DB items
        Dim efforts =
                _newEfforts.Select(Function(effort) _
                                       New ADR_Zeiten_Leistungen() _
                                           With {.Anzahl = effort.Amount,
                                                 .Faktor = effort.Factor,
                                                 .LeistungstypUID = effort.TypeId,
                                                 .LeistungUID = effort.Id,
                                                 .Notiz = effort.Note,
                                                 .ZeitUID = effort.TimeId})
        ' Add the new items to the DB
        context.ADR_Zeiten_LeistungenSet.AddRange(efforts)
    End Sub

#End Region

End Class
End Namespace
