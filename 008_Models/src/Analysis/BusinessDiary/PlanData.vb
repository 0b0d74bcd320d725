Namespace Analysis.BusinessDiary

    ''' <summary>
    ''' One planned shift from personnel planning. Start and end may be Nothing when only hours are
    ''' planned.
    ''' </summary>
    Public Class PlanData

#Region "Properties"

        ''' <summary>
        ''' HR-PersonnelPlanning / UID
        ''' </summary>
        Public Property PlanUID As Guid

        ''' <summary>
        ''' HR-PersonnelPlanning / Start
        ''' </summary>
        Public Property PlanStart As DateTime? '=Date

        ''' <summary>
        ''' HR-PersonnelPlanning / Ende
        ''' </summary>
        Public Property PlanEnd As DateTime? '=Date

        ''' <summary>
        ''' HR-PersonnelPlanning / Hours
        ''' </summary>
        Public Property PlanHours As Double

        ''' <summary>
        ''' HR-PersonnelPlanning / BreakMinutes
        ''' </summary>
        Public Property PlanBreak As Double

        ''' <summary>
        ''' HR-PersonnelPlanning / Kosten
        ''' </summary>
        Public Property PlanCosts As Double

        ''' <summary>
        ''' PlanHours - PlanBreak
        ''' </summary>
        Public ReadOnly Property NettoHours As Double
            Get
                ' Recomputed on every read from the two stored values, so it follows any change to
                ' either; e.g. 8 and 0.5 give 7.5. It turns negative if PlanBreak exceeds
                ' PlanHours.
                Return (Me.PlanHours - Me.PlanBreak)
            End Get
        End Property

        ''' <summary>
        ''' HR-Activity / ShortCode oder Name
        ''' </summary>
        Public Property ActivityShort As String

        ''' <summary>
        ''' HR-Activity / Color
        ''' </summary>
        Public Property ActivityColor As Integer           'Drawing.Color

        ''' <summary>
        ''' FIBU-Workplace / ShortName oder Name
        ''' </summary>
        Public Property WorkplaceShort As String

        ''' <summary>
        ''' FIBU-Workplace / Color
        ''' </summary>
        Public Property WorkplaceColor As Integer      'Drawing.Color

        ''' <summary>
        ''' HR-PersonnelPlanning / PlanNote
        ''' </summary>
        Public Property Note As String

#End Region 'Properties

    End Class

End Namespace
