' Holds planned and actual hours for one cost center, labelled by the cost center fields;
' SummaryCache fills it from plans and worktimes.
Imports System
Namespace EventManagement.Demands
Public Class DemandCostcenterSummary

#Region "Properties - Costcenter"

    Public Property CostcenterColor As Integer

    Public Property CostcenterId As Guid

    Public Property CostcenterName As String

    Public Property CostcenterSortId As Integer

#End Region


#Region "Properties - Time spent"

    Public Property ActualHours As Double

    Public Property PlannedHours As Double

    ''' <summary>
    ''' Positive when more was worked than planned.
    ''' </summary>
    Public ReadOnly Property Difference As Double
        Get
            Return ActualHours - PlannedHours
        End Get
    End Property

#End Region

End Class
End Namespace
