' Holds one work period of an employment: its start and end, break, worked hours, commute, sales
' and provision data, plus its break ranges and performance entries. The two collection properties
' never hold Nothing after construction or assignment. CopyFrom transfers most values from another
' instance and shares its collections rather than duplicating them.
Imports HumanResourcesEnums

Namespace Settlements
''' <summary>
''' Eine Zeit in einem Arbeitsverhältnis
''' </summary>
Public Class Worktime
    ''' <summary>
    ''' Initialized so that Breaks returns an empty list rather than Nothing before any assignment.
    ''' </summary>
    Private _breaks As ICollection(Of TimeRange) = New List(Of TimeRange)
    Private _performances As IList(Of WorktimePerformance) = New List(Of WorktimePerformance)

    Public Property Id() As Guid
    Public Property BusinessId As Guid
    Public Property BusinessCostUnitId As String
    Public Property ChangedAt As Date
    Public Property CompanyCostUnitId As String
    Public Property CostcenterNumber As Integer?
    Public Property EmploymentId As Guid

    ''' <summary>
    ''' Kommt, Anfang, Start
    ''' </summary>
    ''' <returns></returns>
    Public Property From As Date

    Public Property Break As Double
    Public Property BreakSource As EPausenberücksichtigung
    Public Property Commute As Double
    Public Property ProvisionPercent As Double
    Public Property Sales As Double
    Public Property State As ZeitenStatusEinsatz
    Public Property UpfrontMoney As Double
    Public Property WorkedHours As Double
    Public Property WorkEnd As Date
    Public Property WorkStart As Date

    Public Property Breaks As ICollection(Of TimeRange)
        Get
            Return _breaks
        End Get
        Set(value As ICollection(Of TimeRange))
            ' Assigning Nothing yields a fresh empty list, so callers can enumerate Breaks without
            ' a null check.
            _breaks = If(value, New List(Of TimeRange))
        End Set
    End Property

    Public Property Performances As IList(Of WorktimePerformance)
        Get
            Return _performances
        End Get
        Set(value As IList(Of WorktimePerformance))
            ' Reassigning the current collection leaves the field untouched; otherwise Nothing is
            ' replaced with an empty array.
            If Not Object.Equals(value, _performances) Then
                _performances = If(value, New WorktimePerformance() {})
            End If
        End Set
    End Property

    ''' <summary>
    ''' Id, From, BreakSource, the cost unit fields and CostcenterNumber are not copied. Breaks and
    ''' Performances end up referencing the source's collections, so later changes made through
    ''' either object appear in both.
    ''' </summary>
    Public Sub CopyFrom(time As Worktime)
        Breaks = time.Breaks
        BusinessId = time.BusinessId
        ChangedAt = time.ChangedAt
        EmploymentId = time.EmploymentId
        Break = time.Break
        Commute = time.Commute
        Performances = time.Performances
        ProvisionPercent = time.ProvisionPercent
        Sales = time.Sales
        State = time.State
        UpfrontMoney = time.UpfrontMoney
        WorkedHours = time.WorkedHours
        WorkEnd = time.WorkEnd
        WorkStart = time.WorkStart
    End Sub
End Class

End Namespace
