Namespace ScoreSystem.Scores
    ''' <summary>
    ''' An object's score of one score type, as IObjectScoresChangedNotifier reports it changed.
    ''' </summary>
    Public Class ObjectTypeScoreEntry
    End Class
End Namespace
