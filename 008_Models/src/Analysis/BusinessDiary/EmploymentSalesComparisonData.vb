' Compares one employment's sales with factory and workplace sales. The outer class holds work
' start and end, first and last sale, a photo, colors and a list of hourly rows. Each hourly row
' pairs sales with hours for the factory and the workplace to give per-hour rates.
Namespace Analysis.BusinessDiary
    Public Class EmploymentSalesComparisonData
        ''' <summary>
        ''' HourData is a public field, not a property, and starts as Nothing.
        ''' </summary>
        Public HourData As List(Of EmploymentSalesComparisonHourData)
        Public Property FirstSale As Date?
        Public Property LastSale As Date?
        Public Property Foto As Byte()
        Public Property FactoryColor As Integer
        Public Property WorkplaceColor As Integer
        Public Property WorkStart As Date?
        Public Property WorkEnd As Date?
        Public Property WorkedHours As Double
    End Class

    Public Class EmploymentSalesComparisonHourData
        Public Property Hour As Integer
        Public Property Day As Date
        Public ReadOnly Property HourDate As Date
            Get
                ' The time part of Day is dropped before Hour is added, so Day at 14:30 with Hour
                ' 9 gives 09:00 that day; Hour 24 rolls into the next day.
                Return Me.Day.Date.AddHours(Me.Hour)
            End Get
        End Property
        Public Property FactorySales As Double
        Public Property FactoryHours As Double
        Public ReadOnly Property FactorySalesPerHour As Double
            Get
                ' Returns 0 when FactoryHours is zero or negative; the rate is not rounded.
                Return If(Not (FactoryHours > 0), 0, FactorySales / FactoryHours)
            End Get
        End Property
        Public Property WorkplaceSales As Double
        Public Property WorkplaceHours As Double
        Public ReadOnly Property WorkplaceSalesPerHour As Double
            Get
                Return If(Not (WorkplaceHours > 0), 0, WorkplaceSales / WorkplaceHours)
            End Get
        End Property
        ''' <summary>
        ''' EmploymentSales has no hours counterpart here, so no per-hour rate is derived for it.
        ''' </summary>
        Public Property EmploymentSales As Double
    End Class
End Namespace
