' Keeps pending folder edits in memory and writes them to the database in one batch. Add,
' MarkAsChanged and Delete only record work in three sets: new folders, changed folders and the
' IDs to delete. The public GetFolder and GetFolders read the database and overlay those pending
' sets, so callers see their unsaved edits. SaveChanges turns the sets into inserts, updates and
' deletes on a fresh context, commits them, then clears the sets.
Imports System.Data.Entity
Imports Models.CustomerManagement
Imports Lorvator.DataModels.HumanResources
Namespace CustomerManagement
    Partial Public Class SystemFoldersRepository
        Implements ISystemFoldersRepository

        ''' <summary>
        ''' Called once per read or save, so each operation gets its own short-lived context, which
        ''' is disposed by a Using block.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Folders edited in memory whose rows already exist; their values replace the database row
        ''' on reads and are copied onto it on save.
        ''' </summary>
        Private _changedFolders As HashSet(Of SystemFolder)
        ''' <summary>
        ''' Stored as IDs rather than folders because a delete only needs the key to find and remove
        ''' the row.
        ''' </summary>
        Private _deletedFolders As HashSet(Of Guid)
        ''' <summary>
        ''' Folders not yet in the database; they are inserted on save and never reach the database
        ''' if deleted first.
        ''' </summary>
        Private _newFolders As HashSet(Of SystemFolder)


        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
            _changedFolders = new HashSet(Of SystemFolder)
            _deletedFolders = new HashSet(Of Guid)
            _newFolders = new HashSet(Of SystemFolder)
        End Sub

        Public Sub Add(folder As SystemFolder) Implements ISystemFoldersRepository.Add
            ' Null and duplicate folders are ignored, with duplicates judged by the folder type's
            ' own equality.
            If folder IsNot Nothing AndAlso Not _newFolders.Contains(folder) Then
                _newFolders.Add(folder)
            End If
        End Sub

        Public Sub Delete(folder As SystemFolder) Implements ISystemFoldersRepository.Delete
            If folder IsNot Nothing Then
                ' A folder that was only added is simply forgotten, so no delete is issued for a
                ' row that was never inserted.
                If _newFolders.Contains(folder) Then
                    _newFolders.Remove(folder)
                Else
                    _deletedFolders.Add(folder.FolderUID)
                End If

                ' Dropping pending edits keeps SaveChangedFolders from updating a row that is
                ' about to be removed.
                _changedFolders.Remove(folder)
            End If
        End Sub

        Public Sub DeleteRange(folders As IEnumerable(Of SystemFolder)) Implements ISystemFoldersRepository.DeleteRange
            If folders IsNot Nothing Then
                For Each folder In folders
                    Delete(folder)
                Next
            End If
        End Sub

        Public Sub MarkAsChanged(folder As SystemFolder) Implements ISystemFoldersRepository.MarkAsChanged
            ' New and deleted folders are not checked here; a new folder marked as changed finds
            ' no row in SaveChangedFolders and is then written by SaveNewFolders.
            If folder IsNot Nothing AndAlso Not _changedFolders.Contains(folder) Then
                _changedFolders.Add(folder)
            End If
        End Sub

        Public Function GetFolder(id As Guid) As SystemFolder Implements ISystemFoldersRepository.GetFolder
            ' Pending changed folders win over new ones, and both win over the database, so
            ' callers see their unsaved values.
            Dim result = _changedFolders.FirstOrDefault(Function(x) x.FolderUID = id)
            If result Is Nothing Then result = _newFolders.FirstOrDefault(Function(x) x.FolderUID = id)

            ' A deleted ID skips the database, so a folder that is still stored reads as Nothing
            ' until the delete is saved or cleared.
            If result Is Nothing AndAlso Not _deletedFolders.Contains(id) Then
                Using context = _contextFactory.Invoke
                    result = GetFolders(context).FirstOrDefault(Function(x) x.FolderUID = id)
                End Using
            End If

            Return result
        End Function

        Public Function GetFolders(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SystemFolder) Implements ISystemFoldersRepository.GetFolders
            If systemIds Is Nothing Then Return Array.Empty(Of SystemFolder)

            Dim result As List(Of SystemFolder)
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                ' Changed IDs are excluded from the database rows as well as deleted ones, because
                ' their in-memory copies are appended below and would otherwise appear twice.
                Dim deletedFolders = _changedFolders.Select(Function(x) x.FolderUID).Union(_deletedFolders)

                ' Example: database folders A, B and C for system S, with A changed, B deleted and
                ' D new, gives C from this query and then A and D appended.
                result = GetFolders(context).Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso
                                                   Not deletedFolders.Contains(x.FolderUID)).ToList()
                ' Union merges changed and new folders, so a folder held in both sets is returned
                ' once.
                result.AddRange(_changedFolders.Union(_newFolders).Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso
                                                                                      Not _deletedFolders.Contains(x.FolderUID)))
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The creator is joined by hand, as the model maps no navigation from a folder to its
        ''' creator's employment.
        ''' </summary>
        Private Function GetFolders(context As Entities) As IQueryable(Of SystemFolder)
            ' Group Join with DefaultIfEmpty is a left join, so a folder whose creator has no
            ' employment row is still returned.
            Return From x In context.SystemOrdnerSet
                   Group Join e In context.ADR_BeschäftigungenSet On x.ErfasserUID Equals e.BeschäftigungUID Into creators = Group
                   From creator In creators.DefaultIfEmpty()
                   Select New SystemFolder With {
                       .FolderUID = x.OrdnerUID, .SystemUID = x.SystemUID, .AddressUID = x.KundenbetriebUID, .Folder = x.Ordner,
                       .Name = x.Bezeichnung, .Note = x.Notiz, .ParentFolder = x.Oberordner, .ParentFolderType = x.OberordnerTyp,
                       .Release = x.Freigabe, .SortId = x.SortId, .State = CType(x.Status, HumanResourcesEnums.SystemOrdnerStatuswerte),
                       .ValidFrom = x.GültigAb, .ValidTo = x.GültigBis,
                       .CategoryUID = x.KategorieUID, .CategoryName = x.Kategorien.Bezeichnung, .CategoryShortname = x.Kategorien.Kürzel,
                       .CategoryColor = If(x.Kategorien Is Nothing, 0, x.Kategorien.Farbe),
                       .CreatorUID = x.ErfasserUID, .CreatorName = creator.ADR.Rufname,
                       .GroupUID = x.GruppeUID, .GroupName = x.Gruppen.Bezeichnung, .GroupShortname = x.Gruppen.Kürzel,
                       .GroupColor = If(x.Gruppen Is Nothing, 0, x.Gruppen.Farbe)}
        End Function

        Public Sub ClearChanges() Implements ISystemFoldersRepository.ClearChanges
            ' Discards all pending work without touching the database.
            _changedFolders.Clear()
            _deletedFolders.Clear()
            _newFolders.Clear()
        End Sub

        Public Sub SaveChanges() Implements ISystemFoldersRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection by hand keeps it open across the load queries made while
                ' changes are applied and the final commit.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only after the commit succeeds; if context.SaveChanges throws, the pending
                ' sets stay so the save can be retried.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Applies pending work to a caller's context without committing or clearing, so the caller
        ''' must call context.SaveChanges and then ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedFolders.Count > 0 Then
                SaveChangedFolders(context)
            End If

            If _deletedFolders.Count > 0 Then
                SaveDeletedFolders(context)
            End If

            If _newFolders.Count > 0 Then
                SaveNewFolders(context)
            End If
        End Sub

        Private Sub SaveChangedFolders(context As Entities)
            Dim changedFoldersId = _changedFolders.Select(Function(x) x.FolderUID)
            ' All changed rows are loaded in a single query and indexed by ID for lookup in the
            ' loop.
            Dim changedEntities = context.SystemOrdnerSet.Where(Function(x) changedFoldersId.Contains(x.OrdnerUID)).ToDictionary(Function(x) x.OrdnerUID, Function(x) x)
            Dim changedEntity As SystemOrdner = Nothing
            For Each changedFolder In _changedFolders
                ' A changed folder with no stored row is skipped without an error.
                If changedEntities.TryGetValue(changedFolder.FolderUID, changedEntity) Then
                    changedEntity.Bezeichnung = changedFolder.Name
                    changedEntity.ErfasserUID = changedFolder.CreatorUID
                    changedEntity.Freigabe = changedFolder.Release
                    changedEntity.GruppeUID = changedFolder.GroupUID
                    changedEntity.GültigAb = changedFolder.ValidFrom
                    changedEntity.GültigBis = changedFolder.ValidTo
                    changedEntity.KategorieUID = changedFolder.CategoryUID
                    changedEntity.KundenbetriebUID = changedFolder.AddressUID
                    changedEntity.Notiz = changedFolder.Note
                    changedEntity.Oberordner = changedFolder.ParentFolder
                    changedEntity.OberordnerTyp = changedFolder.ParentFolderType
                    changedEntity.Ordner = changedFolder.Folder
                    changedEntity.OrdnerUID = changedFolder.FolderUID
                    changedEntity.SortId = changedFolder.SortId
                    ' The enum state is stored as its integer value, the reverse of the CType in
                    ' the read query.
                    changedEntity.Status = CInt(changedFolder.State)
                    changedEntity.SystemUID = changedFolder.SystemUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedFolders(context As Entities)
            ' Rows are loaded before removal, and IDs that match no row are ignored.
            context.SystemOrdnerSet.RemoveRange(context.SystemOrdnerSet.Where(Function(x) _deletedFolders.Contains(x.OrdnerUID)).ToList())
        End Sub

        Private Sub SaveNewFolders(context As Entities)
            ' Only the category, group and creator IDs are written; the names and colors read
            ' through the joins are not stored on the row.
            Dim newEntities = _newFolders.Select(Function(x) New SystemOrdner With {
                                                     .Bezeichnung = x.Name,
                                                     .ErfasserUID = x.CreatorUID,
                                                     .Freigabe = x.Release,
                                                     .GruppeUID = x.GroupUID,
                                                     .GültigAb = x.ValidFrom,
                                                     .GültigBis = x.ValidTo,
                                                     .KategorieUID = x.CategoryUID,
                                                     .KundenbetriebUID = x.AddressUID,
                                                     .Notiz = x.Note,
                                                     .Oberordner = x.ParentFolder,
                                                     .OberordnerTyp = x.ParentFolderType,
                                                     .Ordner = x.Folder,
                                                     .OrdnerUID = x.FolderUID,
                                                     .SortId = x.SortId,
                                                     .Status = CInt(x.State),
                                                     .SystemUID = x.SystemUID
                                                 })

            ' AddRange enumerates the lazy Select, creating one entity per pending new folder.
            context.SystemOrdnerSet.AddRange(newEntities)
        End Sub
    End Class
End Namespace
