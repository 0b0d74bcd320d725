Namespace Analysis.BusinessDiary

    ''' <summary>
    ''' One time block of a shift under a Workplace/Activity category. Hours is stored and not
    ''' derived from TimeStart, TimeEnd and Break, so whoever fills it must keep them consistent;
    ''' start and end may be Nothing.
    ''' </summary>
    Public Class MissionTime

#Region "Properties"

        ''' <summary>
        ''' Contains a combination from Workplace and Activity
        ''' </summary>
        Public Property Category As String


        ''' <summary>
        ''' FIBU-Workplace / ShortName oder Name
        ''' </summary>
        Public Property WorkplaceShort As String

        ''' <summary>
        ''' FIBU-Workplace / Color
        ''' </summary>
        Public Property WorkplaceColor As Integer      'Drawing.Color

        ''' <summary>
        ''' HR-Activity / ShortCode oder Name
        ''' </summary>
        Public Property ActivityShort As String

        ''' <summary>
        ''' HR-Activity / Color
        ''' </summary>
        Public Property ActivityColor As Integer           'Drawing.Color


        ''' <summary>
        ''' HR-Time / TimeStart
        ''' </summary>
        Public Property TimeStart As DateTime?  'Nullable

        ''' <summary>
        ''' HR-Time / TimeEnd
        ''' </summary>
        Public Property TimeEnd As DateTime?  'Nullable

        ''' <summary>
        ''' HR-Time / Break
        ''' </summary>
        Public Property Break As Double


        ''' <summary>
        ''' Hours like a EndTime - StartTime - Break
        ''' </summary>
        Public Property Hours As Double


        ''' <summary>
        ''' Can be use for a additionally description
        ''' </summary>
        Public Property Note As String

#End Region 'Properties

    End Class

End Namespace
