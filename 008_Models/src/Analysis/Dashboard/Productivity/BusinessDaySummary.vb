' Holds one business's figures for a single day: planned versus actual sales and planned, required
' and worked hours, without computing anything.
Namespace Analysis.Dashboard.Productivity

    Public Class BusinessDaySummary

        ''' <summary>
        ''' Leaves every property at its type default until the caller sets it.
        ''' </summary>
        Public Sub New()
        End Sub


        Public Property BusinessId As Guid
        Public Property RegionId As Guid
        Public Property Day As Date

        Public Property PlannedSales As Double
        Public Property Sales As Double

        Public Property PlannedHours As Double
        Public Property RequiredHours As Double
        Public Property WorkedHours As Double

    End Class

End Namespace
