' Data-contract group of employment absences under one settlement model, carrying that model's
' UID, names, value type, wage type key, color, factor and print group and sort.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Settlements
<DataContract()>
Public Class EmploymentAbsenceResult

#Region " Properties "

    <DataMember()>
    Public Property ModelUID As Guid

    <DataMember()>
    Public Property ModelName As String

    <DataMember()>
    Public Property ModelShortName As String

    <DataMember()>
    Public Property ModelValueType As AbrechnungsmodellWerteTypen

    <DataMember()>
    Public Property ModelWageTypeKey As Integer

    <DataMember()>
    Public Property ModelColor As Integer

    <DataMember()>
    Public Property Factor As Double

    <DataMember()>
    Public Property PrintGroup As String

    <DataMember()>
    Public Property PrintSort As Integer

    ''' <summary>
    ''' Nested level of the absence data: each entry holds one employment's absences. The list is
    ''' Nothing until assigned.
    ''' </summary>
    <DataMember()>
    Public Property Absences As List(Of EmploymentAbsence)

#End Region

End Class
End Namespace
