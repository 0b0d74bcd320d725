' Declares staging of score types and reads all of them or only those of one card.
Imports System.Linq.Expressions

Namespace ScoreSystem
    Public Interface IScoreTypesDataComponent
        ReadOnly Property ScoreTypes As IScoreTypeRepository
    End Interface

    Public Interface IScoreTypeRepository
        Inherits IRepository
        Sub Add(type As ScoreType)
        Sub MarkAsChanged(type As ScoreType)
        Sub Delete(type As ScoreType)

        Function GetScoreTypes() As IList(Of ScoreType)
        Function GetScoreTypes(cardId As Guid) As IList(Of ScoreType)
    End Interface
End Namespace
