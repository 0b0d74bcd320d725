Namespace ScoreSystem.ScoreCards
    ''' <summary>
    ''' A score type assigned to a score card, as IScoreTypeAssignmentEntryChangedNotifier reports it changed.
    ''' </summary>
    Public Class ScoreTypeAssignmentEntry
    End Class
End Namespace
