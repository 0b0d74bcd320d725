Imports Models.Settlements
Imports HumanResourcesEnums

Namespace Settlements

''' <summary>
''' One employee's settlement record within the batch given by BatchId.
''' </summary>
Public Class Settlement

    Public Property Id As Guid
    Public Property BatchId As Guid

    Public Property AppliedModels As Integer

    Public Property BusinessCostUnitId As String
    Public Property CompanyCostUnitId As String

    ''' <summary>
    ''' Nullable, so a settlement can carry no cost centre number.
    ''' </summary>
    Public Property CostcenterNumber As Integer?

    Public Property EmploymentId As Guid
    Public Property EmployeeCategory As MitarbeiterKategorie

    Public Property EmployeeFirstName As String
    Public Property EmployeeGender As Boolean

    Public Property EmployeeId As Integer

    Public Property EmployeeLastName As String
    Public Property EmployeeExternalId As String


    Public Property EmploymentGroupName As String


    Public Property BusinessId As Guid
    Public Property BusinessColor As Integer
    Public Property BusinessName As String
    Public Property BusinessShortname As String

    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentShortname As String

    ''' <summary>
    ''' None of these collections is initialized here, so each stays Nothing until assigned. Check
    ''' for Nothing before enumerating.
    ''' </summary>
    Public Property Absences As IEnumerable(Of Absence)
    Public Property Bookings As IEnumerable(Of Booking)
    Public Property Compensations As IEnumerable(Of Compensation)
    Public Property Worktimes As IEnumerable(Of Worktime)

    ''' <summary>
    ''' The first and the last day the settlement covers.
    ''' </summary>
    Public Property FirstDay As Date
    Public Property LastDay As Date

    ''' <summary>
    ''' Days on which the employment ended, or a new employment began, within the settled days;
    ''' empty when it ran through.
    ''' </summary>
    Public Property OutDate As IEnumerable(Of Date) = New Date() {}
    Public Property NewEmploymentDate As IEnumerable(Of Date) = New Date() {}

End Class

End Namespace
