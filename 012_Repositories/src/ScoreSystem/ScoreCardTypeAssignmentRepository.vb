' Keeps an in-memory unit of work for score card type assignments. Add, MarkAsChanged and Delete
' only record objects in three pending sets, and nothing reaches the store until a SaveChanges
' overload applies them to an Entities context. That overload updates pending changed rows first,
' then removes deleted ids, then inserts new objects. Reads merge a card's pending new and changed
' objects with stored rows that are neither pending nor deleted, so callers see their unsaved
' edits. The parameterless SaveChanges owns its context, commits it and then clears the pending
' sets.
Imports Lorvator.DataModels.HumanResources.EntitiesExtensions
Imports System.Data.Entity
Imports Models.ScoreSystem
Imports Models
Imports System.Linq.Enumerable

Namespace ScoreSystem

    <RepositoryComponent>
    Public Class ScoreCardTypeAssignmentRepository
        Implements Models.ScoreSystem.IScoreCardTypeAssignmentRepository, IDataComponent

        ''' <summary>
        ''' Called once per save or read; this class disposes each context it returns within that
        ''' call.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        ''' <summary>
        ''' First instance => Created, First Assignement so
        ''' If the Assignment was changed first time Also instance => New Object
        ''' Every Other Reference Must keep the Instance
        ''' If not and the New Instance was unchanged
        ''' the Object gets Added AND Removed so the status can get lost.
        ''' In a Break Scenario in the ScoreSystem itself there
        ''' can be more than one Instance Which references the same object.
        ''' </summary>
        Private ReadOnly _new As New HashSet(Of ScoreCardTypeAssignment)
        ''' <summary>
        ''' Holds assignments already stored whose current values are copied onto their rows at
        ''' save.
        ''' </summary>
        Private ReadOnly _changed As New HashSet(Of ScoreCardTypeAssignment)
        ''' <summary>
        ''' Only the ids of stored rows to remove are kept, because SaveDeleted matches rows by
        ''' ZuweisungUID.
        ''' </summary>
        Private ReadOnly _deleted As New HashSet(Of Guid)

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(card As ScoreCardTypeAssignment) Implements IScoreCardTypeAssignmentRepository.Add
            If card Is Nothing Then Return
            ' Adding an equal object again leaves a single pending insert.
            If Not _new.Contains(card) Then _new.Add(card)
        End Sub

        Public Sub MarkAsChanged(card As ScoreCardTypeAssignment) Implements IScoreCardTypeAssignmentRepository.MarkAsChanged
            If card Is Nothing Then Return
            ' An object still pending as new is skipped, because SaveNew inserts its current
            ' values anyway.
            If Not _new.Contains(card) AndAlso Not _changed.Contains(card) Then
                _changed.Add(card)
            End If
        End Sub

        Public Sub Delete(card As ScoreCardTypeAssignment) Implements IScoreCardTypeAssignmentRepository.Delete
            If card Is Nothing Then Return
            ' A pending new object never reached the store, so dropping it from _new is enough.
            ' Otherwise its id is queued for deletion and any pending update is discarded, so
            ' SaveChanged does not touch a row that is about to be removed.
            If Not _new.Remove(card) Then
                _deleted.Add(card.AssignmentId)
                _changed.Remove(card)
            End If
        End Sub

        Public Sub DeleteAllCardAssignments(cardId As Guid) Implements IScoreCardTypeAssignmentRepository.DeleteAllCardAssignments
            Dim deletedCards As New List(Of ScoreCardTypeAssignment)()
            ' The pending and stored matches are copied first because Delete removes from _new and
            ' _changed.
            For Each card In GetScoreCardAssignments(cardId) : deletedCards.Add(card) : Next
            For Each s In deletedCards : Delete(s) : Next
        End Sub

        Public Sub SaveChanges() Implements IRepository.SaveChanges
            Using context = _contextFactory()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only when context.SaveChanges did not throw, so after a failure the pending
                ' sets remain for another attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Writes into a context owned by the caller, and neither commits that context nor clears
        ''' the pending sets.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub ClearChanges() Implements IRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            ' The count checks skip the database queries of SaveChanged and SaveDeleted when
            ' nothing is pending.
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)
            If _new.Count > 0 Then SaveNew(context)
        End Sub

        Private Sub SaveNew(context As Lorvator.DataModels.HumanResources.Entities)
            ' The projection is lazy; AddRange enumerates it and maps each pending object to one
            ' new row.
            Dim entities = _new.Select(Function(a) New Lorvator.DataModels.HumanResources.ScoreCardTypen With {
                .CardUID = a.CardId,
                .ZuweisungUID = a.AssignmentId,
                .TypUID = a.TypeId,
                .Standardfaktor = a.DefaultFactor,
                .Standardwert = a.DefaultValue
            })
            context.ScoreCardTypenSet.AddRange(entities)
        End Sub

        Private Sub SaveDeleted(context As Lorvator.DataModels.HumanResources.Entities)
            context.ScoreCardTypenSet.RemoveRange(
            context.ScoreCardTypenSet.Where(Function(s) _deleted.Contains(s.ZuweisungUID)))
        End Sub

        Private Sub SaveChanged(context As Lorvator.DataModels.HumanResources.Entities)
            Dim changedIds = _changed.Select(Function(s) s.AssignmentId)
            ' Loads all affected rows in one query keyed by ZuweisungUID. A changed object whose
            ' row is no longer stored is skipped without error.
            Dim entities = context.ScoreCardTypenSet.Where(Function(s) changedIds.Contains(s.ZuweisungUID)) _
                           .ToDictionary(Function(k) k.ZuweisungUID, Function(v) v)
            Dim entity As Lorvator.DataModels.HumanResources.ScoreCardTypen = Nothing
            For Each a In _changed
                If entities.TryGetValue(a.AssignmentId, entity) Then
                    entity.CardUID = a.CardId
                    entity.TypUID = a.TypeId
                    entity.Standardfaktor = a.DefaultFactor
                    entity.Standardwert = a.DefaultValue
                End If
            Next
        End Sub

        Public Function GetScoreCardAssignments(cardId As Guid) As IList(Of ScoreCardTypeAssignment) Implements IScoreCardTypeAssignmentRepository.GetScoreCardAssignments
            ' The callee's ToList materializes the results before this context is disposed.
            Using context = _contextFactory().SetAsReadOnly()
                Return GetScoreCardAssignments(context, cardId)
            End Using
        End Function

        ''' <summary>
        ''' Example: card C has stored rows A1, A2 and A3, with A1 pending as changed and A2
        ''' deleted. The result is the pending A1 object plus a fresh object for A3, because pending
        ''' objects hide stored rows with the same id.
        ''' </summary>
        Private Function GetScoreCardAssignments _
        (context As Lorvator.DataModels.HumanResources.Entities, cardId As Guid) As IList(Of ScoreCardTypeAssignment)
            Dim newUnchangedCards = _new.Union(_changed).Where(Function(s) s.CardId = cardId)
            Dim newUnchangedCardIds = newUnchangedCards.Select(Function(s) s.AssignmentId)
            Dim assignments = (From ass In context.ScoreCardTypenSet
                               Where Not newUnchangedCardIds.Contains(ass.ZuweisungUID) AndAlso
                                     Not _deleted.Contains(ass.ZuweisungUID) AndAlso
                                     ass.CardUID = cardId
                               Select New ScoreCardTypeAssignment With {
                                   .AssignmentId = ass.ZuweisungUID,
                                   .CardId = ass.CardUID,
                                   .TypeId = ass.TypUID,
                                   .DefaultFactor = ass.Standardfaktor,
                                   .DefaultValue = ass.Standardwert
                               }).ToList()
            ' The pending objects come first in the returned list, followed by the stored rows.
            Return newUnchangedCards.Union(assignments).ToList()
        End Function

    End Class

End Namespace
