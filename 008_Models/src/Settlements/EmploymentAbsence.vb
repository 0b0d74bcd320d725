' Data-contract record of one employment's absences: employee and company identifiers, summary
' hours, count and value, and the list of individual SettlementAbsence days.
Imports System.Runtime.Serialization

Namespace Settlements
<DataContract>
Public Class EmploymentAbsence

#Region " Properties "

    <DataMember()>
    Public Property EmploymentUID As Guid

    <DataMember()>
    Public Property EmployeeName As String

    <DataMember()>
    Public Property EmployeeId As Integer

    <DataMember()>
    Public Property EmployeeDATEVId As String

    <DataMember()>
    Public Property CompanyClientId As String

    <DataMember()>
    Public Property CompanyConsultantId As String

    <DataMember()>
    Public Property Hours As Double

    <DataMember()>
    Public Property Count As Integer

    <DataMember()>
    Public Property Value As Double

    ''' <summary>
    ''' Starts as Nothing, so callers must assign a list before adding days.
    ''' </summary>
    <DataMember()>
    Public Property Absences As List(Of SettlementAbsence)

#End Region

End Class
End Namespace
