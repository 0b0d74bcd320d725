' Declares staging of score cards, reads all cards, and reads the axis descriptions of one card by
' its id.
Imports System.Linq.Expressions

Namespace ScoreSystem
    Public Interface IScoreCardsDataComponent
        ReadOnly Property ScoreCards As IScoreCardRepository
    End Interface

    Public Interface IScoreCardRepository
        Inherits IRepository
        Sub Add(card As ScoreCard)
        Sub MarkAsChanged(card As ScoreCard)
        Sub Delete(card As ScoreCard)

        Function GetScoreCardAxisDescriptions(scoreCardId As Guid) As ScoreCardAxisDescriptions
        Function GetScoreCards() As IList(Of ScoreCard)
    End Interface
End Namespace
