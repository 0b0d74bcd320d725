' Holds one calendar day's planned and actual hours and costs. SummaryCache fills it from plans
' and worktimes, then flags it against the event and preparation dates.
Imports System
Namespace EventManagement.Demands
Public Class DemandDaySummary

#Region "Properties - Day"

    Public Property Day As Date

    Public Property IsEventDay As Boolean

    Public Property IsPreparationDay As Boolean

#End Region

#Region "Properties - Time spent"

    Public Property ActualHours As Double

    Public Property PlannedHours As Double

    Public Property Plans As Integer

    ''' <summary>
    ''' Holds distinct employment ids, so an employment with several plans on the day counts once in
    ''' PlannedEmployments.
    ''' </summary>
    Public Property PlannedEmploymentIds As New HashSet(Of Guid)

    Public ReadOnly Property PlannedEmployments As Integer
        Get
            Return PlannedEmploymentIds.Count
        End Get
    End Property

    Public ReadOnly Property DifferenceHours As Double
        Get
            Return ActualHours - PlannedHours
        End Get
    End Property

#End Region

#Region "Properties - Costs"

    Public Property ActualCosts As Double

    Public Property PlannedCosts As Double

    ''' <summary>
    ''' Example: actual 150 against planned 120 gives 30; a negative value means under plan.
    ''' </summary>
    Public ReadOnly Property DifferenceCosts As Double
        Get
            Return ActualCosts - PlannedCosts
        End Get
    End Property

    Public Property ActualPrice As Double

    Public Property PlannedPrice As Double

    Public ReadOnly Property DifferencePrice As Double
        Get
            Return ActualPrice - PlannedPrice
        End Get
    End Property

#End Region

End Class
End Namespace
