' Receives a separate notice for each of four ObjectTypeScoreEntry fields: factor, value, comment
' and note. Each call carries the entry.
Namespace ScoreSystem.Scores
    Public Interface IObjectScoresChangedNotifier

        Sub SelectedObjectScoreFactorChanged(ByVal entry As ObjectTypeScoreEntry)
        Sub SelectedObjectScoreValueChanged(ByVal entry As ObjectTypeScoreEntry)
        Sub SelectedObjectScoreCommentChanged(ByVal entry As ObjectTypeScoreEntry)
        Sub SelectedObjectScoreNoteChanged(ByVal entry As ObjectTypeScoreEntry)

    End Interface
End Namespace
