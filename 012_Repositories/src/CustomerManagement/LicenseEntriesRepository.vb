' Buffers additions, edits and deletions of license entries in memory and writes them to the
' database together, while reads merge that pending state with rows projected from the entity
' context. Add, MarkAsChanged and Delete only update three sets. GetEntry and GetKeyEntries check
' those sets alongside a short-lived context. SaveChanges opens a new context, applies changed,
' deleted and then new entries, commits them, and clears the sets. Public methods that reach the
' database create and dispose their own context from the factory, so no context is held between
' calls.
Imports System.Linq
Imports Lorvator.Repositories.HumanResources
Imports Models.CustomerManagement
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity

Namespace CustomerManagement
	Public Class LicenseEntriesRepository
        Implements ILicenseEntriesRepository


#Region "Private members"

        ''' <summary>
        ''' Creates new instances of the <see cref="Entities"/> context.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Collects changes of existing entities (mark as changed) to save them to the context on <see cref="SaveChanges()"/> call.
        ''' </summary>
        Private ReadOnly _changedEntries As New HashSet(Of LicenseEntry)

        ''' <summary>
        ''' Collects deletions of entities to save them to the context on <see cref="SaveChanges()"/> call.
        ''' </summary>
        Private ReadOnly _deletedEntries As New HashSet(Of Guid)

        ''' <summary>
        ''' Collects newly added entities to save them to the context on <see cref="SaveChanges()"/> call.
        ''' </summary>
        Private ReadOnly _newEntries As New HashSet(Of LicenseEntry)

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Initiates a new instance of the <see cref="LicenseEntriesRepository"/> class.
        ''' </summary>
        ''' <param name="contextFactory">
        ''' Provides a Func which invokes creation of a new instances of the <see cref="Entities"/> context.
        ''' </param>
        Public Sub New(contextFactory As Func(Of Entities))

            ' The factory is invoked on every database operation, so a missing factory is rejected
            ' here rather than at first use.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory

        End Sub

#End Region


#Region "ILicenseEntriesRepository implementation"

        Public Sub Add(entry As LicenseEntry) Implements ILicenseEntriesRepository.Add

            ' Null entries are ignored, and adding an instance that is already pending still
            ' leaves only one pending insert.
            If Not entry Is Nothing AndAlso Not _newEntries.Contains(entry) Then _newEntries.Add(entry)

        End Sub

        Public Sub Delete(entry As LicenseEntry) Implements ILicenseEntriesRepository.Delete

            If Not entry Is Nothing Then

                ' An entry that was only added in memory is dropped from the pending inserts, so
                ' no row is ever written; otherwise its id is queued for deletion.
                If _newEntries.Contains(entry) Then _newEntries.Remove(entry) _
                Else _deletedEntries.Add(entry.LicenseEntryUID)

                ' Removing it from the changed set stops SaveChangedEntries from updating a row
                ' that is deleted in the same save.
                _changedEntries.Remove(entry)

            End If

        End Sub

        Public Sub MarkAsChanged(entry As LicenseEntry) Implements ILicenseEntriesRepository.MarkAsChanged

            If Not entry Is Nothing AndAlso Not _changedEntries.Contains(entry) Then _changedEntries.Add(entry)

        End Sub

        Public Function GetEntry(id As Guid) As LicenseEntry Implements ILicenseEntriesRepository.GetEntry

            ' Pending in-memory versions take precedence over stored rows, so an entry that was
            ' added and then requested is returned without querying the database.
            Dim entry As LicenseEntry = Enumerable.FirstOrDefault(Enumerable.Where(Enumerable.Union(Of LicenseEntry)(_changedEntries, _newEntries),
                                                                                   Function(x) x.LicenseEntryUID = id))

            ' An id queued for deletion yields Nothing even though the row still exists until
            ' SaveChanges runs.
            If entry Is Nothing AndAlso Not _deletedEntries.Contains(id) Then

                Using context As Entities = _contextFactory.Invoke()

                    ' The result is a new projected object, so edits to it are only persisted
                    ' after MarkAsChanged.
                    entry = Queryable.FirstOrDefault(Of LicenseEntry)(GetEntries(context), Function(x) x.LicenseEntryUID = id)

                End Using

            End If

            Return entry

        End Function

        Public Function GetKeyEntries(keyIds As IEnumerable(Of Guid)) As IEnumerable(Of LicenseEntry) _
        Implements ILicenseEntriesRepository.GetKeyEntries

            ' A null key list returns an empty result instead of throwing.
            If keyIds Is Nothing Then Return {}

            Using context As Entities = _contextFactory.Invoke()

                context.SetAsReadOnly()

                ' Stored rows with changed or deleted ids are excluded, so changed entries come
                ' from memory and deleted ones disappear.
                Dim deletedAndChangedKeyIds As IEnumerable(Of Guid) =
                    Enumerable.Union(_changedEntries.Select(Function(x) x.LicenseEntryUID), _deletedEntries)

                Dim entries As IQueryable(Of LicenseEntry) = GetEntries(context)

                ' ToList runs the query before the context is disposed, and Entity Framework
                ' translates the in-memory Contains calls into an IN list.
                Dim changedEntries As List(Of LicenseEntry) =
                    entries.Where(Function(x) Not deletedAndChangedKeyIds.Contains(x.LicenseEntryUID) AndAlso
                                              keyIds.Contains(x.LicenseKeyUID)).ToList()

                ' This sequence is deferred, so it reads the pending sets when the caller
                ' enumerates the result.
                Dim chEntries As IEnumerable(Of LicenseEntry) =
                    Enumerable.Where(Enumerable.Union(_changedEntries, _newEntries),
                                     Function(x) Not _deletedEntries.Contains(x.LicenseEntryUID) AndAlso
                                                 keyIds.Contains(x.LicenseKeyUID))


                ' For example, if key K has stored rows A and B, B is marked changed and C is
                ' added with key K, then A comes from the database and B and C come from memory.
                Return Enumerable.Union(changedEntries, chEntries)

            End Using


        End Function

        ''' <summary>
        ''' The projection runs in the database query and maps each stored column onto the matching
        ''' LicenseEntry property.
        ''' </summary>
        Private Shadows Function GetEntries(context As Entities) As IQueryable(Of LicenseEntry)

            Return context.LizenzeinträgeSet.Select(Of LicenseEntry)(
                Function(entry) New LicenseEntry() With {
                    .CompanyId = entry.FirmaId,
                    .LicenseEntryUID = entry.LizenzEintragUID,
                    .LicenseKeyUID = entry.LizenzschlüsselUID,
                    .Title = entry.Titel,
                    .UserId = entry.UserId
                })

        End Function

        ''' <summary>
        ''' Discards all pending work without touching the database; SaveChanges also calls it after
        ''' a successful commit.
        ''' </summary>
        Public Sub ClearChanges() Implements ILicenseEntriesRepository.ClearChanges

            _changedEntries.Clear()
            _deletedEntries.Clear()
            _newEntries.Clear()

        End Sub


        Public Sub SaveChanges() Implements ILicenseEntriesRepository.SaveChanges

            Using context As Entities = _contextFactory.Invoke()

                ' Opening the connection explicitly keeps it open for all the queries and the
                ' commit that follow in this save.
                context.Database.Connection.Open()

                SaveChanges(context)
                context.SaveChanges()

                ' The sets are cleared only after the commit returns, so if it throws, the pending
                ' changes remain and the save can be retried.
                ClearChanges()

            End Using

        End Sub


        ''' <summary>
        ''' Applies pending changes to a context supplied by the caller without committing or
        ''' clearing them. This lets the caller commit them together with other work.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            If _changedEntries.Count > 0 Then SaveChangedEntries(context)
            If _deletedEntries.Count > 0 Then SaveDeletedEntries(context)
            If _newEntries.Count > 0 Then SaveNewEntries(context)

        End Sub

        Private Sub SaveChangedEntries(context As Entities)

            Dim changedGuids = (From x In _changedEntries Select x.LicenseEntryUID)

            ' Loads all affected stored rows in one query, keyed by id, so the loop below does not
            ' query per entry.
            Dim changedEntries As Dictionary(Of Guid, Lorvator.DataModels.HumanResources.Lizenzeinträge) =
                context.LizenzeinträgeSet.Where(Function(x) changedGuids.Contains(x.LizenzEintragUID)) _
                                         .ToDictionary(keySelector:=Function(x) x.LizenzEintragUID,
                                                       elementSelector:=Function(x) x)


            Dim changed As Lorvator.DataModels.HumanResources.Lizenzeinträge = Nothing

            For Each entry In _changedEntries

                ' Changed entries whose row no longer exists are skipped. Assigning properties on
                ' tracked rows lets the context detect the update on commit.
                If changedEntries.TryGetValue(entry.LicenseEntryUID, changed) Then

                    changed.FirmaId = entry.CompanyId
                    changed.LizenzEintragUID = entry.LicenseEntryUID
                    changed.LizenzschlüsselUID = entry.LicenseKeyUID
                    changed.Titel = entry.Title
                    changed.UserId = entry.UserId

                End If

            Next

        End Sub

        Private Sub SaveDeletedEntries(context As Entities)

            ' The matching rows are loaded and then removed; queued ids with no stored row are
            ' ignored.
            context.LizenzeinträgeSet.RemoveRange(
                            context.LizenzeinträgeSet.Where(Function(x) _deletedEntries.Contains(x.LizenzEintragUID)).ToList())

        End Sub

        Private Sub SaveNewEntries(context As Entities)

            ' The projection is deferred, so AddRange enumerates it and builds one new row for
            ' each pending entry.
            Dim newEntries As IEnumerable(Of Lizenzeinträge) =
                _newEntries.Select(Of Lizenzeinträge)(
                    Function(x) New Lizenzeinträge() With {
                                        .FirmaId = x.CompanyId,
                                        .LizenzEintragUID = x.LicenseEntryUID,
                                        .LizenzschlüsselUID = x.LicenseKeyUID,
                                        .Titel = x.Title,
                                        .UserId = x.UserId
                                          })

            context.LizenzeinträgeSet.AddRange(newEntries)

        End Sub

#End Region


    End Class
End Namespace
