Namespace Analysis.AbsencesOverview
    ''' <summary>
    ''' One day of the absences overview, as IGetAbsencesOverviewDataCommand delivers it; nothing
    ''' reads a member of it yet.
    ''' </summary>
    Public Class DayData
    End Class
End Namespace
