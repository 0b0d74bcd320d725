' Tracks score card additions, edits and deletions in memory and writes them to the ScoreCardsSet
' table in one pass, and reads cards and their chart axis labels back out. Callers record work
' with Add, MarkAsChanged and Delete, then call SaveChanges. SaveChanges either opens its own
' context or stages into a context it is given. Staging runs edits first, then deletions, then
' inserts. The pending sets are cleared only after a self-owned save succeeds.
Imports System.Data.Entity
Imports Lorvator.DataComponents
Imports Lorvator.DataModels.HumanResources
Imports Models.ScoreSystem

Namespace ScoreSystem
    <RepositoryComponent>
    Public Class ScoreCardsRepository
        Implements IDataComponent
        Implements Models.ScoreSystem.IScoreCardRepository

        ''' <summary>
        ''' Each public operation without a context argument creates its own context from this
        ''' factory and disposes it when done.
        ''' </summary>
        ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' A missing factory fails here at construction instead of at the first save or read.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' These sets hold pending work between saves. A card counts as new, as changed, or as
        ''' deleted by its Id.
        ''' </summary>
        Private ReadOnly _new As New HashSet(Of ScoreCard)
        Private ReadOnly _changed As New HashSet(Of ScoreCard)
        Private ReadOnly _delted As New HashSet(Of Guid)

        Public Sub Add(card As ScoreCard) Implements Models.ScoreSystem.IScoreCardRepository.Add
            If card Is Nothing OrElse _new.Contains(card) = True Then Return
            _new.Add(card)
        End Sub

        Public Sub MarkAsChanged(card As ScoreCard) Implements Models.ScoreSystem.IScoreCardRepository.MarkAsChanged
            ' A card still waiting to be inserted needs no update, because the insert already
            ' carries its current values.
            If card Is Nothing OrElse _new.Contains(card) = True OrElse _changed.Contains(card) = True Then Return
            _changed.Add(card)
        End Sub

        Public Sub Delete(card As ScoreCard) Implements Models.ScoreSystem.IScoreCardRepository.Delete
            ' Removing a card that was only pending insertion just cancels the insert, so no
            ' delete reaches the database.
            If card Is Nothing OrElse _new.Remove(card) = True Then Return
            _delted.Add(card.Id)
            ' Dropping the card from the changed set prevents an update from being staged for a
            ' row that is being removed.
            _changed.Remove(card)
        End Sub

        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _delted.Clear()
        End Sub

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges
            Using dbContext = _contextFactory()
                ' Opening the connection by hand keeps one connection open for the staging queries
                ' and the final save.
                dbContext.Database.Connection.Open()

                SaveChanges(dbContext)

                dbContext.SaveChanges()
                ' The pending sets are reset only after the database save returns. If it throws,
                ' they survive for a retry.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' This overload only stages the changes into a shared context. The caller must save that
        ''' context and call ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then SaveChanged(context)
            If _delted.Count > 0 Then SaveDeleted(context)
            If _new.Count > 0 Then SaveNew(context)
        End Sub

        Private Sub SaveNew(context As Entities)
            ' Storno is not set here, so new rows keep the entity's default for it.
            context.ScoreCardsSet.AddRange(_new.Select(Function(card) New ScoreCards() With {
                                                           .Farbe = card.Color,
                                                           .Bezeichnung = card.Name,
                                                           .CardUID = card.Id,
                                                           .Kürzel = card.Shortname,
                                                           .Notiz = card.Note,
                                                           .SortId = card.SortId
                                                           }))
        End Sub

        Private Sub SaveChanged(context As Entities)
            Dim ids = _changed.Select(Function(s) s.Id)
            ' The Contains over the Ids fetches all changed rows in one query. ToDictionary throws
            ' if two rows share a CardUID.
            Dim dicScoreCards = (From s In context.ScoreCardsSet
                                 Where ids.Contains(s.CardUID)
                                 ).ToDictionary(Function(k) k.CardUID, Function(v) v)

            Dim scorecard As ScoreCards = Nothing
            For Each card In _changed
                ' A changed card with no matching row is skipped silently. Edits to tracked
                ' entities are written when the context is saved.
                If dicScoreCards.TryGetValue(card.Id, scorecard) = True Then
                    With scorecard
                        .Bezeichnung = card.Name
                        .Farbe = card.Color
                        .Kürzel = card.Shortname
                        .Notiz = card.Note
                        .SortId = card.SortId
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeleted(context As Entities)
            ' The matching rows are loaded and then marked for removal. Ids with no row are simply
            ' ignored.
            context.ScoreCardsSet.RemoveRange(From s In context.ScoreCardsSet
                                              Where _delted.Contains(s.CardUID) = True
                                              )
        End Sub

        Public Function GetScoreCards() As IList(Of ScoreCard) Implements IScoreCardRepository.GetScoreCards
            Using context = _contextFactory.Invoke.SetAsReadOnly
                Return GetScoreCards(context)
            End Using
        End Function

        Private Function GetScoreCards(context As Entities) As IList(Of ScoreCard)
            ' Only rows whose Storno is False are returned, ordered by SortId.
            Return (From card In context.ScoreCardsSet
                    Where card.Storno = False
                    Order By card.SortId
                    Select New ScoreCard With {
                        .Id = card.CardUID,
                        .Color = card.Farbe,
                        .Name = card.Bezeichnung,
                        .Note = card.Notiz,
                        .Shortname = card.Kürzel,
                        .SortId = card.SortId
                    }
                  ).ToList()
        End Function

        Public Function GetScoreCardAxisDescriptions(scoreCardId As Guid) As ScoreCardAxisDescriptions Implements IScoreCardRepository.GetScoreCardAxisDescriptions
            Using context = _contextFactory()
                Return GetScoreCardAxisDescription(context, scoreCardId)
            End Using
        End Function

        Public Function GetScoreCardAxisDescription(context As Entities, scoreCardId As Guid) As ScoreCardAxisDescriptions
            ' Joins the card's type assignments to their score types, so that each type's
            ' Diagrammwert can pick the axis it labels.
            Dim q = (From scoreTypeAssignment In context.ScoreCardTypenSet
                     Join scoreType In context.ScoretypenSet On scoreTypeAssignment.TypUID Equals scoreType.TypUID
                     Where scoreTypeAssignment.CardUID = scoreCardId
                     Select scoreTypeAssignment.TypUID,
                            ValueType = CType(scoreType.Diagrammwert, HumanResourcesEnums.ScoreDiagramValueTyp),
                            ScoreTypeName = scoreType.Bezeichnung,
                            ScoreTypeColor = scoreType.Farbe
                    ).ToList()

            Dim result = New ScoreCardAxisDescriptions() With {.CardId = scoreCardId}

            ' For example, if a card has type "Skill" with value X and type "Age" with value Size,
            ' the result is XTitle "Skill" and SizeTitle "Age", and the Y fields keep their
            ' defaults. If two types map to the same axis, the later row overwrites the earlier
            ' one.
            For Each scoreAxisDesc In q
                Select Case scoreAxisDesc.ValueType
                    Case HumanResourcesEnums.ScoreDiagramValueTyp.X
                        result.XTitle = scoreAxisDesc.ScoreTypeName
                        result.XColor = scoreAxisDesc.ScoreTypeColor
                    Case HumanResourcesEnums.ScoreDiagramValueTyp.Y
                        result.YTitle = scoreAxisDesc.ScoreTypeName
                        result.YColor = scoreAxisDesc.ScoreTypeColor
                    Case HumanResourcesEnums.ScoreDiagramValueTyp.Size
                        result.SizeTitle = scoreAxisDesc.ScoreTypeName
                        result.SizeColor = scoreAxisDesc.ScoreTypeColor
                End Select
            Next
            Return result
        End Function


    End Class
End Namespace
