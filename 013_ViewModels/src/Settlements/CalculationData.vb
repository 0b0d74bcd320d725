' Plain data holders for settlement calculation: one groups the inputs, one describes a single
' employment day with derived net hours, and one carries paired counts plus a settlement total.
Imports Models.Settlements

Namespace Settlements

    Public Class CalculationData

        ''' <summary>
        ''' Public fields, not checked here, so callers decide whether they may be Nothing.
        ''' </summary>
        Public Absences As IEnumerable(Of Absence)
        Public AssignedModels As IEnumerable(Of SettlementModel)
        Public Employment As Employment
        Public Worktimes As IEnumerable(Of Worktime)

    End Class

    Public Class EmploymentDayData
        Public Property Day As DateTime
        Public Property AbsenceId As Guid?
        Public Property AbsenceTypeColor As Integer
        Public Property AbsenceTypeShortname As String
        Public Property TimeId As Guid?
        Public Property [Break] As Double
        Public Property State As HumanResourcesEnums.ZeitenStatusEinsatz
        Public Property WorkedHours As Double
        ''' <summary>
        ''' Recomputed on every read; e.g. WorkedHours 8.333 and Break 0.5 give 7.833, rounded to
        ''' 7.83.
        ''' </summary>
        Public ReadOnly Property WorkedHoursNetto As Double
            Get
                Return Math.Round(WorkedHours - [Break], 2)
            End Get
        End Property
        Public Property WorkEnd As DateTime?
        Public Property WorkStart As DateTime?
    End Class

    ''' <summary>
    ''' Nothing here keeps each Used count within its Valid count.
    ''' </summary>
    Public Class EmploymentSummary
        Public Property UsedAbsences As Integer
        Public Property ValidAbsences As Integer
        Public Property UsedEmployments As Integer
        Public Property ValidEmployments As Integer
        Public Property UsedWorktimes As Integer
        Public Property ValidWorktimes As Integer
        Public Property TotalSettlements As Integer
    End Class

End Namespace
