' Keeps unsaved additions, edits and deletions of read marks in memory and writes them to the
' database in one batch. Reads build ReadMark objects from stored marks joined with their
' employment and employee rows. While any change is pending, read results are merged with the
' in-memory sets so callers see unsaved state. Each read or save gets a new context from the
' factory and disposes it before returning. SaveChanges stages edits, then deletions, then
' inserts, saves the context, and only then clears the pending sets.
Imports Models.Common
Imports Models.Repositories
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Lorvator.DataModels.HumanResources.Entities
Imports HumanResourcesEnums
Namespace Common
    Public Class ReadMarksRepository
        Implements Models.Repositories.IGenericRepository(Of ReadMark), Models.Common.IReadMarksRepository

        ''' <summary>
        ''' Called once per operation; every context it returns is disposed by a Using block in the
        ''' same method.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Membership in this set and in the new set follows ReadMark's own equality; the deleted
        ''' set holds only ids.
        ''' </summary>
        Private _changedMarks As New HashSet(Of ReadMark)
        Private _deletedMarks As New HashSet(Of Guid)
        Private _newMarks As New HashSet(Of ReadMark)

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then _
                Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory

        End Sub

        Public Sub Add(item As ReadMark) Implements IGenericRepository(Of ReadMark).Add, IReadMarksRepository.Add

            ' Adding the same item twice has no effect.
            If item Is Nothing OrElse _newMarks.Contains(item) Then Exit Sub

            _newMarks.Add(item)

        End Sub

        Public Sub Delete(item As ReadMark) Implements IGenericRepository(Of ReadMark).Delete, IReadMarksRepository.Delete

            If item Is Nothing OrElse _deletedMarks.Contains(item.ReadMarkUID) Then Exit Sub

            ' A mark that was never saved has no stored row, so deleting it only drops it from the
            ' pending inserts.
            If _newMarks.Contains(item) Then
                _newMarks.Remove(item)
            Else
                _deletedMarks.Add(item.ReadMarkUID)
            End If

            ' A deleted mark must not be written back as an edit, so any pending edit for it is
            ' dropped.
            _changedMarks.Remove(item)

        End Sub

        Public Sub MarkAsChanged(item As ReadMark) Implements IGenericRepository(Of ReadMark).MarkAsChanged, IReadMarksRepository.MarkAsChanged

            If item IsNot Nothing AndAlso
                Not _changedMarks.Contains(item) Then _changedMarks.Add(item)

        End Sub

        Public Function GetItem(id As Guid) As ReadMark Implements IGenericRepository(Of ReadMark).GetItem, IReadMarksRepository.GetItem

            ' Lookup order is pending inserts, pending edits, pending deletions, then the
            ' database, so an unsaved edit wins over the stored row and a deleted id returns
            ' Nothing without a query.
            Dim result = _newMarks.FirstOrDefault(Function(x) x.ReadMarkUID = id)

            If result IsNot Nothing Then Return result

            result = _changedMarks.FirstOrDefault(Function(x) x.ReadMarkUID = id)

            If result IsNot Nothing Then Return result

            If _deletedMarks.Contains(id) Then Return Nothing

            Using context = _contextFactory.Invoke

                result = GetMarks(context) _
                    .FirstOrDefault(Function(x) x.ReadMarkUID = id)

            End Using

            Return result
        End Function

        Public Function GetReadMark(linkType As LesevermerkLinkTypen, linkUID As Guid, employmentUID As Guid) As ReadMark Implements Models.Common.IReadMarksRepository.GetReadMark

            ' Goes through GetItems so pending changes are honoured; returns Nothing when no mark
            ' matches.
            Return GetItems(Function(x) x.LinkUID = linkUID AndAlso x.LinkType = linkType AndAlso
                                        x.EmploymentUID = employmentUID).FirstOrDefault()

        End Function

        Public Function GetItems(query As IQuery(Of ReadMark)) As IEnumerable(Of ReadMark) Implements IGenericRepository(Of ReadMark).GetItems, IReadMarksRepository.GetItems

            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Return GetItems(query.AsExpression)

        End Function

        Public Function GetItems(query As Expression(Of Func(Of ReadMark, Boolean))) As IEnumerable(Of ReadMark)

            ' Results are turned into a list before the context is disposed; a deferred query
            ' would run against a disposed context.
            Using context = _contextFactory.Invoke

                ' With nothing pending, the database result is already complete and needs no
                ' merging.
                If _changedMarks.Count > 0 OrElse
                   _deletedMarks.Count > 0 OrElse
                   _newMarks.Count > 0 Then

                    Return GetItemsWithCache(context, query)
                Else
                    Return GetMarks(context) _
                        .Where(query) _
                        .ToList()
                End If

            End Using

        End Function

        Private Function GetItemsWithCache(context As Entities, query As Expression(Of Func(Of ReadMark, Boolean))) As IEnumerable(Of ReadMark)

            ' Ids of edited marks are excluded from stored results because their in-memory
            ' versions are added back below, and deleted ids are excluded entirely. For example,
            ' if stored mark A was edited, the stored A is skipped and the edited A is returned
            ' only if it still matches the query.
            Dim changesToDeletedMarks = _changedMarks _
                .Select(Function(x) x.ReadMarkUID) _
                .Union(_deletedMarks)

            Dim result = GetMarks(context) _
                .Where(Function(x) Not changesToDeletedMarks.Contains(x.ReadMarkUID)) _
                .Where(query) _
                .ToList()

            ' The same predicate is run over the in-memory objects. Union removes an item that is
            ' both new and changed, so it appears once.
            Dim newChangedMarks = _changedMarks.Union(_newMarks).AsQueryable().Where(query)

            result.AddRange(newChangedMarks)

            Return result
        End Function

        Private Function GetMarks(context As Entities) As IQueryable(Of ReadMark)

            ' Inner joins mean a mark whose employment or employee row is missing is never
            ' returned. The employee nickname and short name come only from this join, and saving
            ' never writes them back.
            Return context.LesevermerkeSet _
                .Join(context.ADR_BeschäftigungenSet,
                      Function(mark) mark.BeschäftigungUID, Function(employment) employment.BeschäftigungUID,
                      Function(mark, employment) New With {.mark = mark, .employment = employment}) _
                .Join(context.ADRSet,
                      Function(x) x.employment.MitarbeiterUID, Function(employee) employee.MitarbeiterUID,
                      Function(x, employee) New ReadMark With {
                         .EmployeeNickname = employee.Rufname,
                         .EmployeeShortname = employee.Kürzel,
                         .EmploymentUID = x.mark.BeschäftigungUID,
                         .LinkType = x.mark.LinkTyp,
                         .LinkUID = x.mark.LinkUID,
                         .Note = x.mark.Notiz,
                         .ReadAt = x.mark.GelesenAm,
                         .ReadMarkUID = x.mark.VermerkUID,
                         .ReadWithProgram = x.mark.ProgId,
                         .State = x.mark.Anzeigestatus
                      })

        End Function

        Public Sub ClearChanges() Implements IGenericRepository(Of ReadMark).ClearChanges, IReadMarksRepository.ClearChanges

            ' Throws away pending changes without touching the database.
            _changedMarks.Clear()
            _deletedMarks.Clear()
            _newMarks.Clear()

        End Sub

        Public Sub SaveChanges() Implements IGenericRepository(Of ReadMark).SaveChanges, IReadMarksRepository.SaveChanges

            ' With nothing pending, no context or connection is opened.
            If _changedMarks.Count = 0 AndAlso
               _deletedMarks.Count = 0 AndAlso
               _newMarks.Count = 0 Then Exit Sub

            Using context = _contextFactory.Invoke

                With context.Database.Connection

                    ' Opening the connection here keeps it open for the staging queries and the
                    ' final save, instead of it being opened and closed per command.
                    .Open()
                    SaveChanges(context)
                    context.SaveChanges()

                End With

                ' This runs only if context.SaveChanges did not throw, so a failed save leaves the
                ' pending sets in place for another attempt.
                ClearChanges()

            End Using
        End Sub

        ''' <summary>
        ''' Stages pending changes on the caller's context without saving or clearing them. The
        ''' caller must then call the context's SaveChanges and, after success, ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            If _changedMarks.Count > 0 Then _
                SaveChangedMarks(context)

            If _deletedMarks.Count > 0 Then _
                SaveDeletedMarks(context)

            If _newMarks.Count > 0 Then _
                SaveNewMarks(context)

        End Sub

        Private Sub SaveChangedMarks(context As Entities)

            Dim marksToSave = _changedMarks.Select(Function(x) x.ReadMarkUID)

            ' Loads the stored rows of all edited marks in one query, keyed by id.
            Dim changedMarks =
                context.LesevermerkeSet _
                .Where(Function(x) marksToSave.Contains(x.VermerkUID)) _
                .ToDictionary(Function(x) x.VermerkUID, Function(x) x)

            Dim changedMark As Lesevermerke = Nothing

            For Each item In _changedMarks
                ' An edited mark with no stored row, for example one removed elsewhere, is skipped
                ' without error.
                If changedMarks.TryGetValue(item.ReadMarkUID, changedMark) Then
                    With changedMark
                        .Anzeigestatus = item.State
                        .BeschäftigungUID = item.EmploymentUID
                        .GelesenAm = item.ReadAt
                        .LinkTyp = item.LinkType
                        .LinkUID = item.LinkUID
                        .Notiz = item.Note
                        .ProgId = item.ReadWithProgram
                        .VermerkUID = item.ReadMarkUID
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedMarks(context As Entities)

            ' Stored rows are loaded and then removed; ids with no stored row are ignored.
            context.LesevermerkeSet.RemoveRange(
                context.LesevermerkeSet _
                .Where(Function(x) _deletedMarks.Contains(x.VermerkUID)) _
                .ToList()
            )

        End Sub

        Private Sub SaveNewMarks(context As Entities)

            ' The projection is deferred and is run when AddRange enumerates it.
            Dim newMarks = _newMarks _
                .Select(Function(x) New Lesevermerke With {
                            .Anzeigestatus = x.State,
                            .BeschäftigungUID = x.EmploymentUID,
                            .GelesenAm = x.ReadAt,
                            .LinkTyp = x.LinkType,
                            .LinkUID = x.LinkUID,
                            .Notiz = x.Note,
                            .ProgId = x.ReadWithProgram,
                            .VermerkUID = x.ReadMarkUID
                            })

            context.LesevermerkeSet.AddRange(newMarks)

        End Sub

    End Class

End Namespace
