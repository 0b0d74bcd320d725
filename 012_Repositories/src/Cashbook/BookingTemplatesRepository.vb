' Keeps pending additions, edits and deletions of booking templates in memory and writes them to
' the database through a context taken from the factory. Reads merge database rows with that
' pending state, so callers see changes that are not yet saved. Saving applies changed, deleted
' and new templates to one context, commits it, and only then empties the three pending sets.
' ClearChanges drops the pending state without writing anything.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
    Public Class BookingTemplatesRepository
        Implements IBookingTemplatesRepository

        ''' <summary>
        ''' Invoked once per read or save; each context it returns is disposed by the Using block
        ''' that asked for it.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Edited templates waiting to be copied onto their existing rows, matched by TemplateUID.
        ''' </summary>
        Private ReadOnly _changedTemplates As New HashSet(Of BookingTemplate)
        ''' <summary>
        ''' Deletions are held by id, not by object, because only the key is needed to remove the
        ''' row.
        ''' </summary>
        Private ReadOnly _deletedTemplates As New HashSet(Of Guid)
        ''' <summary>
        ''' Templates that have no row yet and will be inserted on save.
        ''' </summary>
        Private ReadOnly _newTemplates As New HashSet(Of BookingTemplate)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(template As BookingTemplate) Implements IBookingTemplatesRepository.Add
            If template IsNot Nothing AndAlso Not _newTemplates.Contains(template) Then _newTemplates.Add(template)
        End Sub

        Public Sub Delete(template As BookingTemplate) Implements IBookingTemplatesRepository.Delete
            If template Is Nothing Then Exit Sub
            ' A template that is still only pending as new was never written, so it is dropped
            ' from the insert set instead of queuing a delete for a row that does not exist.
            If _newTemplates.Contains(template) Then
                _newTemplates.Remove(template)
            Else
                _deletedTemplates.Add(template.TemplateUID)
            End If
            ' Removed from the edit set either way, so a deleted template's edits are never
            ' written.
            _changedTemplates.Remove(template)
        End Sub

        Public Sub MarkAsChanged(template As BookingTemplate) Implements IBookingTemplatesRepository.MarkAsChanged
            If template IsNot Nothing AndAlso Not _changedTemplates.Contains(template) Then _changedTemplates.Add(template)
        End Sub

        Public Function GetTemplates(query As IQuery(Of BookingTemplate)) As IEnumerable(Of BookingTemplate) Implements IBookingTemplatesRepository.GetTemplates
            ' A null query yields an empty array without creating a context.
            If query Is Nothing Then Return New BookingTemplate() {}

            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                Dim expression = query.AsExpression
                ' Changed ids are left out of the database part because their edited copies come
                ' from memory instead; deleted ids are left out so they vanish before saving.
                Dim templateIds = _changedTemplates.Select(Function(x) x.TemplateUID).Union(_deletedTemplates)

                ' ToList runs the database query while the context is still open.
                Dim tempResult = (From x In GetTemplates(context)
                                  Where Not templateIds.Contains(x.TemplateUID)).Where(expression).ToList
                ' The same filter expression is applied to the in-memory templates through LINQ to
                ' Objects. Example: the database holds A and B, A is marked changed, B is deleted
                ' and C is new; the database part returns nothing, and this part returns the
                ' edited A and C.
                Dim result = (From x In _changedTemplates.Union(_newTemplates)
                              Where Not _deletedTemplates.Contains(x.TemplateUID)).AsQueryable.Where(expression)

                ' Database matches come first in the result, followed by pending in-memory ones.
                tempResult.AddRange(result)

                Return tempResult
            End Using
        End Function

        ''' <summary>
        ''' Inner join on the account id, so an element whose account has no row is not returned;
        ''' the integer columns are cast to their enums.
        ''' </summary>
        Private Function GetTemplates(context As Entities) As IQueryable(Of BookingTemplate)
            Return From x In context.BuchungsvorlagenElementeSet
                   Join y In context.KontenSet On x.KontoUID Equals y.BuchungskontoUID
                   Select New BookingTemplate With {
                                                                     .AccountName = y.Bezeichnung,
                                                                     .AccountNumber = y.KontoNr,
                                                                     .AccountUID = x.KontoUID,
                                                                     .BookingText = x.Buchungstext,
                                                                     .BookingType = CType(x.Buchungstyp, BuchungsTypen),
                                                                     .Expenses = x.Abgang,
                                                                     .Income = x.Zugang,
                                                                     .LorvatorAccountId = y.GLKontoUID,
                                                                     .SetUID = x.VorlageUID,
                                                                     .SortId = x.SortId,
                                                                     .TemplateUID = x.ElementUID,
                                                                     .Visibility = CType(x.Sichtbarkeitslevel, Sichtbarkeitslevel)
                                                                     }
        End Function

        Public Sub ClearChanges() Implements IBookingTemplatesRepository.ClearChanges
            _changedTemplates.Clear()
            _deletedTemplates.Clear()
            _newTemplates.Clear()
        End Sub

        Public Sub SaveChanges() Implements IBookingTemplatesRepository.SaveChanges
            ' Nothing pending means no context is created at all.
            If _changedTemplates.Count = 0 AndAlso
                    _deletedTemplates.Count = 0 AndAlso
                    _newTemplates.Count = 0 Then Exit Sub

            Using context As Entities = _contextFactory.Invoke()
                ' Opened explicitly so the helper queries and the final commit share one
                ' connection instead of opening and closing it for each operation.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Cleared only after the commit succeeds; if SaveChanges throws, the pending sets
                ' remain for another attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending changes on a caller's context without committing or clearing; the
        ''' caller must call context.SaveChanges and then ClearChanges itself.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedTemplates.Count > 0 Then SaveChangedTemplates(context)
            If _deletedTemplates.Count > 0 Then SaveDeletedTemplates(context)
            If _newTemplates.Count > 0 Then SaveNewTemplates(context)
        End Sub

        Private Sub SaveChangedTemplates(context As Entities)
            Dim ids = _changedTemplates.Select(Function(x) x.TemplateUID)
            ' Loads the existing rows for all edited ids in one query, keyed by ElementUID.
            Dim entities = (From x In context.BuchungsvorlagenElementeSet
                            Where ids.Contains(x.ElementUID)).ToDictionary(
                                              Function(x) x.ElementUID,
                                              Function(x) x)
            Dim entity As BuchungsvorlagenElemente = Nothing

            For Each template In _changedTemplates
                ' An edited template whose row no longer exists is skipped without error.
                If entities.TryGetValue(template.TemplateUID, entity) Then
                    entity.Abgang = template.Expenses
                    entity.Buchungstext = template.BookingText
                    entity.Buchungstyp = CInt(template.BookingType)
                    entity.ElementUID = template.TemplateUID
                    entity.KontoUID = template.AccountUID
                    entity.Sichtbarkeitslevel = CInt(template.Visibility)
                    entity.SortId = template.SortId
                    entity.VorlageUID = template.SetUID
                    entity.Zugang = template.Income
                End If
            Next
        End Sub

        Private Sub SaveDeletedTemplates(context As Entities)
            ' Matching rows are loaded and then removed; ids with no row are ignored.
            context.BuchungsvorlagenElementeSet.RemoveRange(
                            (From x In context.BuchungsvorlagenElementeSet
                             Where _deletedTemplates.Contains(x.ElementUID)).ToList)
        End Sub

        Private Sub SaveNewTemplates(context As Entities)
            ' The Select is lazy; AddRange enumerates it, building one new entity per pending
            ' template with the same field mapping as the update.
            Dim newEntities = _newTemplates.Select(Function(x) New BuchungsvorlagenElemente With {
                                                               .Abgang = x.Expenses,
                                                               .Buchungstext = x.BookingText,
                                                               .Buchungstyp = CInt(x.BookingType),
                                                               .ElementUID = x.TemplateUID,
                                                               .KontoUID = x.AccountUID,
                                                               .Sichtbarkeitslevel = CInt(x.Visibility),
                                                               .SortId = x.SortId,
                                                               .VorlageUID = x.SetUID,
                                                               .Zugang = x.Income
                                                               })

            context.BuchungsvorlagenElementeSet.AddRange(newEntities)
        End Sub

    End Class
End Namespace
