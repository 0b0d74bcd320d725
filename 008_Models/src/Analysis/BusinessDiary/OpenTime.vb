Namespace Analysis.BusinessDiary

    ''' <summary>
    ''' Opening hours of one day, with start and end held as TimeSpan values apart from Day.
    ''' </summary>
    Public Class OpenTime

#Region "Properties"

        ''' <summary>
        ''' Day
        ''' </summary>
        Public Property Day As Date

        ''' <summary>
        ''' StartTime
        ''' </summary>
        Public Property StartTime As TimeSpan

        ''' <summary>
        ''' EndTime
        ''' </summary>
        Public Property EndTime As TimeSpan


#End Region 'Properties

    End Class

End Namespace
