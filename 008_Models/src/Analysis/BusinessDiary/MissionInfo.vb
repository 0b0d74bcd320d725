Namespace Analysis.BusinessDiary

    ''' <summary>
    ''' One shift row for the diary, holding stamped, worked and planned times next to hours, sales
    ''' and costs. StampEnd, WorkStart, WorkEnd and the plan fields are nullable, so a shift still
    ''' open or without a plan leaves them as Nothing.
    ''' </summary>
    Public Class MissionInfo

#Region "Properties"

        ''' <summary>
        ''' HR-Time / UID
        ''' </summary>
        Public Property TimeUID As Guid

        ''' <summary>
        ''' HR-Employment/HR-Person / UID
        ''' </summary>
        Public Property EmploymentUID As Guid

        ''' <summary>
        ''' HR-Person / Employee
        ''' </summary>
        Public Property EmployeeName As String

        ''' <summary>
        ''' HR-Person / Employee
        ''' </summary>
        Public Property EmployeeNameShort As String

        ''' <summary>
        ''' HR-Person / Foto
        ''' </summary>
        Public Property EmployeeFoto As Byte()

        ''' <summary>
        ''' FIBU-Workplace / UID
        ''' </summary>
        Public Property WorkplaceUID As Guid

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
        ''' HR-Time / StampStart
        ''' </summary>
        Public Property StampStart As Date

        ''' <summary>
        ''' HR-Time / StampEnd
        ''' </summary>
        Public Property StampEnd As Date? 'nullable

        ''' <summary>
        ''' HR-Time / WorkStart
        ''' </summary>
        Public Property WorkStart As Date? 'nullable

        ''' <summary>
        ''' HR-Time / WorkEnd
        ''' </summary>
        Public Property WorkEnd As Date? 'nullable


        ''' <summary>
        ''' HR-Time / StampHours
        ''' </summary>
        Public Property StampHours As Double

        ''' <summary>
        ''' HR-Time / StampBreak
        ''' </summary>
        Public Property StampBreak As Double

        ''' <summary>
        ''' HR-Time / BreakNetto
        ''' </summary>
        Public Property Break As Double


        ''' <summary>
        ''' HR-Time / StampNettoHours
        ''' </summary>
        Public Property NettoHours As Double

        ''' <summary>
        ''' HR-Time / PlanUID
        ''' </summary>
        Public Property PlanUID As Guid?

        ''' <summary>
        ''' HR-Time / PlanStart
        ''' </summary>
        Public Property PlanStart As Date? 'nullable

        ''' <summary>
        ''' HR-Time / PlanEnd
        ''' </summary>
        Public Property PlanEnd As Date? 'nullable

        ''' <summary>
        ''' HR-Time / PlanBreak
        ''' </summary>
        Public Property PlanBreak As Double

        ''' <summary>
        ''' HR-Time / PlanHours
        ''' </summary>
        Public Property PlanHours As Double


        ''' <summary>
        ''' HR-Time / Sales
        ''' </summary>
        Public Property Sales As Double

        ''' <summary>
        ''' HR-Time / Costs
        ''' </summary>
        Public Property Costs As Double

        ''' <summary>
        ''' Sales-Costs
        ''' </summary>
        Public ReadOnly Property SalesCostsDifference As Double
            Get
                ' Computed on every read and never stored. It goes negative when costs exceed
                ' sales; e.g. 1200 sales and 300 costs give 900.
                Return (Me.Sales - Me.Costs)
            End Get
        End Property

        ''' <summary>
        ''' Costs in percent
        ''' </summary>
        Public ReadOnly Property CostShare As Double
            Get
                'null division protect
                If Me.Sales > 0 Then
                    ' Share in percent, rounded to two decimals; e.g. costs 300 on sales 1200 give
                    ' 25. Math.Round without a mode rounds midpoints to even.
                    Return Math.Round(Me.Costs / Me.Sales * 100, 2)
                End If
                ' Zero or negative sales return 0 instead of failing or yielding infinity, so a
                ' shift with costs but no sales shows a 0 % share.
                Return 0
            End Get
        End Property


        ''' <summary>
        ''' HR-Time / TimeNote
        ''' </summary>
        Public Property Note As String


#End Region 'Properties

    End Class

End Namespace
