Namespace Settlements
    ''' <summary>
    ''' Which model results the settlement view lists: all of the selected employment, or only
    ''' those that used data of the selected day.
    ''' </summary>
    Public Enum ModelResultSelections
        SelectedEmployment
        SelectedDay
    End Enum
End Namespace
