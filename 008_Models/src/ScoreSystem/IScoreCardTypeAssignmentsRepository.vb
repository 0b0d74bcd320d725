' Declares staging of score card type assignments, read per card; DeleteAllCardAssignments removes
' the assignments of a card given only its id.
Imports System.Linq.Expressions

Namespace ScoreSystem
    Public Interface IScoreCardTypeAssignmentsDataComponent
        ReadOnly Property ScoreCardTypeAssignments As IScoreCardTypeAssignmentRepository
    End Interface

    Public Interface IScoreCardTypeAssignmentRepository
        Inherits IRepository
        Sub Add(card As ScoreCardTypeAssignment)
        Sub MarkAsChanged(card As ScoreCardTypeAssignment)
        Sub Delete(card As ScoreCardTypeAssignment)
        Sub DeleteAllCardAssignments(cardId As Guid)

        Function GetScoreCardAssignments(cardId As Guid) As IList(Of ScoreCardTypeAssignment)
    End Interface
End Namespace
