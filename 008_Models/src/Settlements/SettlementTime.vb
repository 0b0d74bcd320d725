' Data-contract row for one worked time entry on a day. It flattens the related department,
' factory, employee, cost center and company data into plain fields: UIDs, short names, colors and
' sort ids. It also carries the entry's start and end and the list of SettlementResult rows
' computed for it, so a consumer needs nothing else to group or print the entry.
Imports System.Runtime.Serialization

Imports ExtensionMethods

Namespace Settlements
<DataContract>
Public Class SettlementTime

#Region " Properties "

    <DataMember()>
    Public Property Day As Date

    <DataMember()>
    Public Property TimeUID As Guid

    <DataMember()>
    Public Property IsHoliday As Boolean

    <DataMember()>
    Public Property DepartmentUID As Guid

    <DataMember()>
    Public Property DepartmentShortName As String

    <DataMember()>
    Public Property DepartmentColor As Integer

    <DataMember()>
    Public Property DepartmentSortId As Integer

    <DataMember()>
    Public Property FactoryUID As Guid

    <DataMember()>
    Public Property FactoryShortName As String

    <DataMember()>
    Public Property FactoryColor As Integer

    <DataMember()>
    Public Property FactorySortId As Integer

    <DataMember()>
    Public Property EmploymentUID As Guid

    <DataMember()>
    Public Property EmployeeId As Integer

    <DataMember()>
    Public Property EmployeeDATEVId As String

    <DataMember()>
    Public Property EmployeeName As String

    <DataMember()>
    Public Property EmploymentHourlyWage As Double

    ''' <summary>
    ''' StartTime and EndTime hold full date and time values, unlike TimeRange.StartTime, which is
    ''' only a time of day.
    ''' </summary>
    <DataMember()>
    Public Property StartTime As DateTime

    <DataMember()>
    Public Property EndTime As DateTime

    <DataMember()>
    Public Property CostCenterUID As Guid

    <DataMember()>
    Public Property CostCenterName As String

    <DataMember()>
    Public Property CostCenterColor As Integer

    <DataMember()>
    Public Property CompanyClientId As String

    <DataMember()>
    Public Property CompanyUID As Guid

    <DataMember()>
    Public Property ConsultantId As String

    ''' <summary>
    ''' This is the only list in these models initialised inline, so code that constructs an
    ''' instance can add results at once. The data contract serializer runs no initialisers, so a
    ''' deserialised instance without this member has Nothing here.
    ''' </summary>
    <DataMember()>
    Public Property Results As New List(Of SettlementResult)

#End Region

End Class
End Namespace
