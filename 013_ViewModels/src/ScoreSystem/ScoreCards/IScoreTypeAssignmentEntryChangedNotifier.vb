' Receives change notices for a ScoreTypeAssignmentEntry's selected score type, default factor and
' default value, each with the affected entry.
Namespace ScoreSystem.ScoreCards
    Public Interface IScoreTypeAssignmentEntryChangedNotifier
        Sub SelectedScoreTypeChanged(entry As ScoreTypeAssignmentEntry)
        Sub DefaultFactorChanged(entry As ScoreTypeAssignmentEntry)
        Sub DefaultValueChanged(entry As ScoreTypeAssignmentEntry)
    End Interface
End Namespace
