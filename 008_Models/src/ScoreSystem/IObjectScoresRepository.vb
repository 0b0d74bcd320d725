' Declares storage of scores attached to objects by a link type and id, reading either the scores
' of one object or the content score results of several objects under one score card.
Imports System.Linq.Expressions
Imports HumanResourcesEnums

Namespace ScoreSystem
    Public Interface IObjectScoresDataComponent
        ReadOnly Property ObjectScores As IObjectScoresRepository
    End Interface

    Public Interface IObjectScoresRepository
        Inherits IRepository
        Sub Add(score As ObjectScore)
        Sub MarkAsChanged(score As ObjectScore)
        Sub Delete(score As ObjectScore)

        Function GetObjectScores(linkType As ObjectScoreLinkTyp, linkId As Guid) As IList(Of ObjectScore)

        Function GetObjectScoreContentResults(linkType As ObjectScoreLinkTyp, linkIds As IEnumerable(Of Guid), cardId As Guid) As IList(Of ContentScoreResult)
    End Interface
End Namespace
