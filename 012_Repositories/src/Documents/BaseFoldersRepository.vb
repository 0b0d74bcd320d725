' Keeps additions, edits and deletions of base folders in memory and writes them to the database
' in one batch through a context made by the injected factory. Reads merge the database rows with
' these pending buffers: rows that are changed or deleted locally are left out, and the local new
' and changed objects are added instead. The parameterless SaveChanges opens a context, applies
' changed, deleted and then new folders, commits, and only then clears the buffers. The overload
' that takes a context applies the same changes inside a caller's context and leaves committing
' and clearing to that caller.
Imports System.Data.Entity
Imports Human = Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports MainModels = Models.Documents
Imports Models.Documents
Imports Models.Repositories
Imports StringMethods

Namespace Documents

    Public Class BaseFoldersRepository
        Implements IBaseFoldersRepository

        ''' <summary>
        ''' Called once per read or save; each call yields a fresh context that the Using block
        ''' disposes.
        ''' </summary>
        Private _contextFactory As Func(Of Human.Entities)
        ''' <summary>
        ''' Set membership relies on how BaseFolder defines equality, so adding or marking the same
        ''' folder twice keeps one entry.
        ''' </summary>
        Private _changedFolders As HashSet(Of MainModels.BaseFolder) = New HashSet(Of MainModels.BaseFolder)
        ''' <summary>
        ''' Deletions are tracked by UID only, because the database rows are found by key when
        ''' saving.
        ''' </summary>
        Private _deletedFolders As HashSet(Of Guid) = New HashSet(Of Guid)
        Private _newFolders As HashSet(Of MainModels.BaseFolder) = New HashSet(Of MainModels.BaseFolder)

#Region "INITIALIZATION"

        Public Sub New(contextFactory As Func(Of Human.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

#End Region

#Region "METHODS"

#Region "ADD TO / REMOVE FROM REPOSITORY"

        Public Sub Add(ByVal folder As BaseFolder) Implements IBaseFoldersRepository.Add
            If folder IsNot Nothing AndAlso Not _newFolders.Contains(folder) Then _newFolders.Add(folder)
        End Sub

        ''' <summary>
        ''' Nothing is ignored.
        ''' </summary>
        Public Sub Delete(ByVal folder As BaseFolder) Implements IBaseFoldersRepository.Delete
            If folder Is Nothing Then Return

            ' A folder that was never saved is just dropped from the new buffer, so no delete is
            ' issued for a row that does not exist; otherwise its UID is queued.
            If _newFolders.Contains(folder) Then
                _newFolders.Remove(folder)
            Else
                _deletedFolders.Add(folder.BaseFolderUID)
            End If

            ' Removing it from the changed set keeps SaveChangedFolders from updating a row that
            ' is about to be deleted.
            _changedFolders.Remove(folder)
        End Sub

        ''' <summary>
        ''' A new folder may also be marked here: reads merge it once through Union, and
        ''' SaveChangedFolders skips it because it has no database row yet.
        ''' </summary>
        Public Sub MarkAsChanged(ByVal folder As BaseFolder) Implements IBaseFoldersRepository.MarkAsChanged
            If folder IsNot Nothing AndAlso Not _changedFolders.Contains(folder) Then _changedFolders.Add(folder)
        End Sub

#End Region

#Region "GET OBJECTS FROM REPOSITORY"

        Public Function GetFolders() As IEnumerable(Of BaseFolder) Implements IBaseFoldersRepository.GetFolders
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' get folders from database that have not been deleted from repository
                Dim doNotReturn = _changedFolders.Select(Function(x) x.BaseFolderUID).Union(_deletedFolders)
                ' The list is filled while the context is still open, since the query cannot run
                ' after End Using disposes it.
                Dim states As New List(Of BaseFolder)(GetDatabaseFolders(context).Where(Function(x) Not doNotReturn.Contains(x.BaseFolderUID)))
                ' include new and changed folders
                Dim returnFolders = _changedFolders.Union(_newFolders).Where(Function(x) Not _deletedFolders.Contains(x.BaseFolderUID))
                states.AddRange(returnFolders)

                Return states
            End Using
        End Function

        Public Function GetFolders(ByVal query As IQuery(Of BaseFolder)) As IEnumerable(Of BaseFolder) Implements IBaseFoldersRepository.GetFolders
            If query Is Nothing Then Throw New ArgumentNullException("query")

            Using context = _contextFactory()
                context.SetAsReadOnly()

                ' The same expression runs against the database and against the in-memory folders,
                ' so it must both translate to SQL and behave the same on objects.
                Dim linqQuery = query.AsExpression

                ' get folders from database that have not been deleted and that match the query
                Dim doNotReturn = _changedFolders.Select(Function(x) x.BaseFolderUID).Union(_deletedFolders)
                Dim states As New List(Of BaseFolder)(GetDatabaseFolders(context).Where(linqQuery).
                                                      Where(Function(x) Not doNotReturn.Contains(x.BaseFolderUID)))

                ' add folders that match the query from the repository
                Dim returnFolders = _changedFolders.Union(_newFolders).Where(Function(x) Not _deletedFolders.Contains(x.BaseFolderUID)).AsQueryable
                states.AddRange(returnFolders.Where(linqQuery))

                Return states
            End Using
        End Function

        Private Function GetDatabaseFolders(ByVal context As Human.Entities) As IQueryable(Of MainModels.BaseFolder)
            ' The group join keeps folders without assignments, giving them an empty
            ' AssignedFunctions list; stored integers are cast to the enum.
            Return From folder In context.BasisordnerSet
                   Group Join defaultAssignment In context.BasisordnerStandardZuweisungenSet On folder.BasisordnerUID Equals defaultAssignment.BasisordnerUID Into Functions = Group
                   Select New MainModels.BaseFolder With {
                         .AssignedFunctions = (From f In Functions Select CType(f.Funktion, BasisordnerFunktionen)).ToList,
                         .BaseFolderUID = folder.BasisordnerUID,
                         .DefaultPath = folder.Standardwert,
                         .Name = folder.Bezeichnung,
                         .Number = folder.Nummer}
        End Function

#End Region

#Region "CLEAR CHANGES"

        Public Sub ClearChanges() Implements IBaseFoldersRepository.ClearChanges
            _changedFolders.Clear()
            _deletedFolders.Clear()
            _newFolders.Clear()
        End Sub

#End Region

#Region "SAVE CHANGES"

        Public Sub SaveChanges() Implements IBaseFoldersRepository.SaveChanges
            ' if there are no changes ignore call
            If _changedFolders.Count = 0 AndAlso _deletedFolders.Count = 0 AndAlso _newFolders.Count = 0 Then Return

            ' The early return above means no connection is opened when nothing is pending.
            Using context = _contextFactory()
                ' Opening the connection explicitly keeps it open for all queries below and the
                ' commit, instead of reopening it per query.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Reached only if the commit succeeds; if it throws, the pending changes stay
                ' buffered for another attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Does not commit or clear the buffers; the caller must call context.SaveChanges and then
        ''' ClearChanges, or a later save applies the same changes again.
        ''' </summary>
        Public Sub SaveChanges(ByVal context As Human.Entities)
            If _changedFolders.Count > 0 Then SaveChangedFolders(context)
            If _deletedFolders.Count > 0 Then SaveDeletedFolders(context)
            If _newFolders.Count > 0 Then SaveNewFolders(context)
        End Sub

        Private Sub SaveChangedFolders(ByVal context As Human.Entities)
            Dim changed = _changedFolders.Select(Function(x) x.BaseFolderUID)
            ' get folders in database to update
            Dim folders = (From folder In context.BasisordnerSet
                           Where changed.Contains(folder.BasisordnerUID)).
                           ToDictionary(Function(x) x.BasisordnerUID, Function(x) x)
            ' Assignments for all changed folders are loaded in one query and filtered per folder,
            ' rather than queried once per folder.
            Dim dbAssignments As List(Of Human.BasisordnerStandardZuweisungen) = (From a In context.BasisordnerStandardZuweisungenSet
                                                                                  Where changed.Contains(a.BasisordnerUID)).ToList
            Dim entity As Human.Basisordner = Nothing
            For Each folder In _changedFolders
                ' Changed folders with no database row, such as new ones also marked changed, are
                ' skipped without error.
                If folders.TryGetValue(folder.BaseFolderUID, entity) Then
                    entity.BasisordnerUID = folder.BaseFolderUID
                    entity.Bezeichnung = folder.Name
                    entity.Nummer = folder.Number
                    entity.Standardwert = folder.DefaultPath
                    ' Nothing leaves stored assignments untouched, whereas an empty list removes
                    ' all of them.
                    If folder.AssignedFunctions IsNot Nothing Then UpdateBaseFolderAssignments(context, dbAssignments, folder)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only the difference is written: with A and B stored and B and C assigned, A is removed,
        ''' C is added and B's row is kept.
        ''' </summary>
        Private Sub UpdateBaseFolderAssignments(ByVal context As Human.Entities, ByVal dbAssignments As List(Of Human.BasisordnerStandardZuweisungen), ByVal folder As BaseFolder)
            Dim currentAssignments = dbAssignments.Where(Function(x) x.BasisordnerUID = folder.BaseFolderUID).ToList
            Dim remove = currentAssignments.Where(Function(x) Not folder.AssignedFunctions.Contains(CType(x.Funktion, BasisordnerFunktionen)))
            context.BasisordnerStandardZuweisungenSet.RemoveRange(remove)
            Dim add = (From f In folder.AssignedFunctions
                       Where Not currentAssignments.Select(Function(x) CType(x.Funktion, BasisordnerFunktionen)).Contains(f)
                       Select New Human.BasisordnerStandardZuweisungen With {
                             .BasisordnerUID = folder.BaseFolderUID,
                             .Funktion = CInt(f),
                             .ZuweisungUID = Guid.NewGuid})
            context.BasisordnerStandardZuweisungenSet.AddRange(add)
        End Sub

        Private Sub SaveDeletedFolders(ByVal context As Human.Entities)
            ' A deleted folder's assignments are removed along with the folder itself, and both
            ' removals are committed together.
            context.BasisordnerStandardZuweisungenSet.RemoveRange(context.BasisordnerStandardZuweisungenSet.Where(Function(x) _deletedFolders.Contains(x.BasisordnerUID)))
            context.BasisordnerSet.RemoveRange((From x In context.BasisordnerSet
                                                Where _deletedFolders.Contains(x.BasisordnerUID)).ToList())
        End Sub

        Private Sub SaveNewFolders(ByVal context As Human.Entities)
            Dim newFolder As Human.Basisordner = Nothing
            Dim assignments As IEnumerable(Of Human.BasisordnerStandardZuweisungen) = Nothing
            For Each folder In _newFolders
                ' The key comes from the model, so the caller must have set BaseFolderUID before
                ' adding.
                newFolder = New Human.Basisordner With {
                    .BasisordnerUID = folder.BaseFolderUID,
                    .Bezeichnung = folder.Name,
                    .Nummer = folder.Number,
                    .Standardwert = folder.DefaultPath}
                context.BasisordnerSet.Add(newFolder)

                If folder.AssignedFunctions IsNot Nothing Then
                    ' Each assignment row gets a new Guid as its key.
                    assignments = (From f In folder.AssignedFunctions
                                   Select New Human.BasisordnerStandardZuweisungen With {
                                    .BasisordnerUID = folder.BaseFolderUID,
                                    .Funktion = CInt(f),
                                    .ZuweisungUID = Guid.NewGuid})
                    context.BasisordnerStandardZuweisungenSet.AddRange(assignments)
                End If
            Next
        End Sub

#End Region

#End Region

    End Class

End Namespace
