Namespace MissingsSummary
    ''' <summary>
    ''' Flat record pairing an employment with its company, business, department and workplace
    ''' identifiers and with day and hour figures; its only logic is two read-only getters computed
    ''' from the stored vacation values.
    ''' </summary>
    Public Class EmploymentMissingsSummary
        Public Property EmploymentId As Guid
        Public Property EmploymentName As String
        ''' <summary>
        ''' The sort ids are stored integers only; nothing in this class orders by them.
        ''' </summary>
        Public Property EmploymentSortId As Integer
        Public Property CompanyId As Guid
        Public Property CompanyName As String
        Public Property BusinessId As Guid
        Public Property BusinessName As String
        Public Property BusinessStreet As String
        Public Property BusinessCity As String
        Public Property BusinessPostcode As String
        Public Property BusinessSortId As Integer
        Public Property DepartmentId As Guid
        Public Property DepartmentName As String
        Public Property WorkplaceId As Guid
        Public Property WorkplaceName As String
        Public Property WorkplaceSortId As Integer
        Public Property BudgetDays As Double
        Public Property BudgetHours As Double
        ''' <summary>
        ''' MissingDays, SickDays and FurtherMissingDays are set independently; nothing here sums
        ''' them or checks them against each other.
        ''' </summary>
        Public Property MissingDays As Double
        Public Property SickDays As Double
        Public Property FurtherMissingDays As Double
        ''' <summary>
        ''' VacationDays is the only figure subtracted in RestDays.
        ''' </summary>
        Public Property VacationDays As Double
        ''' <summary>
        ''' Changing this or PreviousYearVacationDays changes both DueVacationDaysTotal and RestDays
        ''' on their next read.
        ''' </summary>
        Public Property DueVacationDays As Double
        ''' <summary>
        ''' Recomputed on every read, e.g. 25 due plus 5 from the previous year gives 30.
        ''' </summary>
        Public ReadOnly Property DueVacationDaysTotal As Double
            Get
                Return DueVacationDays + PreviousYearVacationDays
            End Get
        End Property
        Public Property PreviousYearVacationDays As Double
        ''' <summary>
        ''' Can go negative when taken vacation exceeds the total, e.g. 30 total minus 32 taken
        ''' gives -2; with 12 taken it gives 18.
        ''' </summary>
        Public ReadOnly Property RestDays As Double
            Get
                Return DueVacationDaysTotal - VacationDays
            End Get
        End Property
        ''' <summary>
        ''' Nothing here checks that the start date falls before the end date.
        ''' </summary>
        Public Property FilterStartDate As DateTime
        Public Property FilterEndDate As DateTime
    End Class

End Namespace
