' Keeps new, changed and deleted task history entries in memory, merges them with database rows
' when reading, and writes them back only on SaveChanges. The database side reads history rows
' linked to tasks, left-joined to employments for the editor's name, and turns them into
' TaskHistoryEntry objects. GetItem and GetItems check the pending sets first, so callers see
' unsaved edits. SaveChanges stages changed, then deleted, then new entries on one context, and
' clears the pending sets after the context commits.
Imports Models.Repositories
Imports Models.TaskManagement
Imports Lorvator.DataModels.HumanResources
Imports DynamicInterfaceProxy.DynamicInterfaceImplementations
Imports Models
Imports System.Linq.Expressions
Namespace TaskManagement
<RepositoryComponent>
Partial Public Class HistoryEntriesRepository
    Implements ITaskHistoryEntriesRepository, IDataComponent, IGenericRepository(Of TaskHistoryEntry)

    ''' <summary>
    ''' Liste von Aktionen die aus der Kompatibilität zur alten Version der Anwendung nicht angezeigt werden sollen.
    ''' </summary>
    Private Shared _excludeEntryActions As New List(Of HumanResourcesEnums.TaskHistorieAktionen) From {
                                                                    HumanResourcesEnums.TaskHistorieAktionen.ProjekteWaehlen,
                                                                    HumanResourcesEnums.TaskHistorieAktionen.TeilnehmerWaehlen,
                                                                    HumanResourcesEnums.TaskHistorieAktionen.ProjektVerantwortlichkeiten,
                                                                    HumanResourcesEnums.TaskHistorieAktionen.DocumentsSelectEntity,
                                                                    HumanResourcesEnums.TaskHistorieAktionen.PhasenAendern,
                                                                    HumanResourcesEnums.TaskHistorieAktionen.Zuordnung,
                                                                    HumanResourcesEnums.TaskHistorieAktionen.NeuerEintrag
                                                                    }


End Class

#Region " Data component stuff "
Partial Class HistoryEntriesRepository ' ITaskHistoryEntriesRepository
    ''' <summary>
    ''' Invoked once per read or save to get a fresh Entities context, which is disposed as soon as
    ''' that operation ends.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Edited entries; membership follows TaskHistoryEntry's own equality, and field values are
    ''' read from these objects only at save time.
    ''' </summary>
    Private _changedEntries As HashSet(Of TaskHistoryEntry)
    ''' <summary>
    ''' Only the key is kept, because removing a row needs nothing else.
    ''' </summary>
    Private _deletedEntries As HashSet(Of Guid)
    ''' <summary>
    ''' Entries with no database row yet; deleting one just drops it from here, so nothing is
    ''' written for it.
    ''' </summary>
    Private _newEntries As HashSet(Of TaskHistoryEntry)

    Public Sub New(contextFactory As Func(Of Entities))
        _changedEntries = New HashSet(Of TaskHistoryEntry)
        _deletedEntries = New HashSet(Of Guid)
        _newEntries = New HashSet(Of TaskHistoryEntry)

        ' Rejects a null factory so every later Invoke can rely on it.
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Nothing and repeat adds are ignored; the entry only reaches the database on the next
    ''' SaveChanges.
    ''' </summary>
    Public Sub Add(item As TaskHistoryEntry) Implements IGenericRepository(Of TaskHistoryEntry).Add, ITaskHistoryEntriesRepository.Add
        If item IsNot Nothing AndAlso Not _newEntries.Contains(item) Then
            _newEntries.Add(item)
        End If
    End Sub

    Public Sub Delete(item As TaskHistoryEntry) Implements IGenericRepository(Of TaskHistoryEntry).Delete
        If item IsNot Nothing AndAlso Not _deletedEntries.Contains(item.HistoryEntryUID) Then
            ' A still-unsaved entry is dequeued instead, so neither an insert nor a delete is
            ' issued for it.
            If _newEntries.Contains(item) Then
                _newEntries.Remove(item)
            Else
                _deletedEntries.Add(item.HistoryEntryUID)
            End If

            ' Drops any queued edit so SaveChangedEntries never writes to a row that is being
            ' removed.
            _changedEntries.Remove(item)
        End If
    End Sub

    Public Sub MarkAsChanged(item As TaskHistoryEntry) Implements IGenericRepository(Of TaskHistoryEntry).MarkAsChanged, ITaskHistoryEntriesRepository.MarkAsChanged
        If item IsNot Nothing AndAlso Not _changedEntries.Contains(item) Then
            _changedEntries.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' Looks in new entries, then changed ones, then the database; a UID queued for deletion
    ''' returns Nothing without a query, and excluded actions are not filtered here, unlike
    ''' GetItems.
    ''' </summary>
    Public Function GetItem(id As Guid) As TaskHistoryEntry Implements IGenericRepository(Of TaskHistoryEntry).GetItem
        Dim entry = _newEntries.FirstOrDefault(Function(x) x.HistoryEntryUID = id)
        If entry Is Nothing Then entry = _changedEntries.FirstOrDefault(Function(x) x.HistoryEntryUID = id)
        If entry Is Nothing AndAlso Not _deletedEntries.Contains(id) Then
            Using context = _contextFactory.Invoke()
                ' GetEntries(context) restricts to task-linked rows, so an id of any other history
                ' row returns Nothing.
                entry = GetEntries(context).FirstOrDefault(Function(x) x.HistoryEntryUID = id)
            End Using
        End If
        Return entry
    End Function

    Public Function GetEntries(taskUID As Guid) As IEnumerable(Of TaskHistoryEntry) Implements ITaskHistoryEntriesRepository.GetEntries
        Using context = _contextFactory()
            ' Reads the database only, without pending entries or the excluded actions; ToList
            ' materialises the rows before the context is disposed.
            Return GetEntries(context).Where(Function(x) x.TaskUID = taskUID).ToList
        End Using
    End Function
    Public Function GetEntries(taskIds As IEnumerable(Of Guid)) As IList(Of TaskHistoryEntry) Implements ITaskHistoryEntriesRepository.GetEntries
        ' Nothing or an empty id list returns an empty array without opening a context.
        If taskIds Is Nothing OrElse taskIds.Count = 0 Then Return New TaskHistoryEntry() {}

        Using context = _contextFactory()
            Return GetEntries(context).Where(Function(s) taskIds.Contains(s.TaskUID)).ToList
        End Using
    End Function


    Public Function GetItems(query As IQuery(Of TaskHistoryEntry)) As IEnumerable(Of TaskHistoryEntry) Implements IGenericRepository(Of TaskHistoryEntry).GetItems
        If query Is Nothing Then Throw New ArgumentNullException("query")

        Using context as Entities = _contextFactory()
            ' Database rows to hide: changed ones are replaced by their in-memory copy, deleted
            ' ones must vanish.
            Dim changedAndDelted= _changedEntries.Select(Function(x) x.HistoryEntryUID).Union(_deletedEntries)
            ' This part runs as a database query, so the query expression must be translatable by
            ' Entity Framework.
            Dim firstResult = GetEntries(context).
                        Where(Function(x) Not changedAndDelted.Contains(x.HistoryEntryUID)).
                        Where(query.AsExpression).
                        Where(Function(s) Not _excludeEntryActions.Contains(s.Action)).ToList

            ' Adds pending changed and new entries not queued for deletion, filtered by the same
            ' expression in memory; Union keeps an entry that is both new and changed only once.
            firstResult.AddRange(_changedEntries.Union(_newEntries).Where(Function(x) Not _deletedEntries.Contains(x.HistoryEntryUID)).AsQueryable.Where(query.AsExpression).Where(Function(s) Not _excludeEntryActions.Contains(s.Action)).ToList())

            Return firstResult

        End Using
    End Function

    ''' <summary>
    ''' The task entries, with the name of the employment that wrote them.
    ''' </summary>
    Private Function GetEntries(context As Entities) As IQueryable(Of TaskHistoryEntry)
        ' Group Join with DefaultIfEmpty is a left outer join, so entries whose BearbeiterUID
        ' matches no employment are still returned.
        Return From x In context.HistorieneinträgeSet
               Where x.LinkTyp = HumanResourcesEnums.LinkTypes.Aufgabe
               Group Join e In context.ADR_BeschäftigungenSet On x.BearbeiterUID Equals e.BeschäftigungUID Into employments = Group
               From e In employments.DefaultIfEmpty()
               Select New TaskHistoryEntry With {
                   .HistoryEntryUID = x.HistorienEintragUID,
                   .Action = x.Aktion,
                   .EmploymentUID = x.BearbeiterUID,
                   .EmploymentName = e.ADR.Rufname,
                   .TaskUID = x.LinkUID,
                   .ProgramId = x.ProgID,
                   .Time = x.Zeitpunkt,
                   .Note = x.Notiz}
    End Function

#Region "Kompatibilität der Datenbank zur alten Anwendung"

#End Region

    ''' <summary>
    ''' Discards all pending work without touching the database.
    ''' </summary>
    Public Sub ClearChanges() Implements IGenericRepository(Of TaskHistoryEntry).ClearChanges, IRepository.ClearChanges
        _changedEntries.Clear()
        _deletedEntries.Clear()
        _newEntries.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of TaskHistoryEntry).SaveChanges, IRepository.SaveChanges
        ' Returns early when nothing is pending, so no context or connection is created.
        If _changedEntries.Count = 0 AndAlso
                _deletedEntries.Count = 0 AndAlso
                _newEntries.Count = 0 Then

            Exit Sub
        End If

        Using context = _contextFactory.Invoke()
            ' A connection opened by hand stays open for the context's lifetime, so the lookup
            ' queries and the final write share it.
            context.Database.Connection.Open()

            SaveChanges(context)
            context.SaveChanges()
            ' Reached only if context.SaveChanges did not throw, so a failed save keeps the
            ' pending entries.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' For callers that share one context across data components: changes are only staged, the
    ''' caller commits, and the pending sets are not cleared here.
    ''' </summary>
    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
        SaveChanges(context.EntitiesContext)
    End Sub

    ''' <summary>
    ''' Delete already removes entries from the changed set, so the changed and deleted groups never
    ''' touch the same row.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedEntries.Count > 0 Then
            SaveChangedEntries(context)
        End If
        If _deletedEntries.Count > 0 Then
            SaveDeletedEntries(context)
        End If
        If _newEntries.Count > 0 Then
            SaveNewEntries(context)
        End If
    End Sub
    Private Sub SaveChangedEntries(context As Entities)
        Dim changedEntries = _changedEntries.Select(Function(x) x.HistoryEntryUID)
        ' Loads all affected stored rows in one query, keyed by UID for the loop below.
        Dim savedItems = (From s In context.HistorieneinträgeSet Where changedEntries.Contains(s.HistorienEintragUID)).
                                                        ToDictionary(Function(x) x.HistorienEintragUID, Function(x) x)
        Dim savedItem As Historieneinträge = Nothing

        For Each item In _changedEntries
            ' Entries without a stored row, such as new entries also marked changed, are skipped
            ' here; SaveNewEntries inserts those afterwards.
            If savedItems.TryGetValue(item.HistoryEntryUID, savedItem) Then

                ' The tracked entity's property changes are written by context.SaveChanges;
                ' LinkTyp is left as stored.
                savedItem.Aktion = item.Action
                savedItem.BearbeiterUID = item.EmploymentUID
                savedItem.LinkUID = item.TaskUID
                savedItem.ProgID = item.ProgramId
                savedItem.Zeitpunkt = item.Time
                savedItem.Notiz = item.Note
            End If
        Next
    End Sub

    Private Sub SaveDeletedEntries(context As Entities)
        ' Rows are loaded first because RemoveRange needs tracked entities; UIDs with no row are
        ' ignored.
        context.HistorieneinträgeSet.
            RemoveRange((From s In context.HistorieneinträgeSet
                         Where _deletedEntries.Contains(s.HistorienEintragUID)).ToList)
    End Sub

    Private Sub SaveNewEntries(context As Entities)
        ' LinkTyp is fixed to Aufgabe so GetEntries finds the row again, and CInt stores the
        ' action as its integer value.
        Dim newItems = _newEntries.
                            Select(Function(x) New Historieneinträge With {
                               .Aktion = CInt(x.Action),
                               .BearbeiterUID = x.EmploymentUID,
                               .HistorienEintragUID = x.HistoryEntryUID,
                               .LinkTyp = HumanResourcesEnums.LinkTypes.Aufgabe,
                               .LinkUID = x.TaskUID,
                               .ProgID = x.ProgramId,
                               .Zeitpunkt = x.Time,
                               .Notiz = x.Note})
        ' AddRange enumerates the deferred Select once, creating each row object then.
        context.HistorieneinträgeSet.AddRange(newItems)
    End Sub



End Class

#End Region

End Namespace
