' Data-contract result of applying one settlement model, holding the model's identity, value type,
' wage type key, color and print ordering together with a value, a factor and the time ranges
' involved.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Settlements
<DataContract>
Public Class SettlementResult

#Region " Properties "

    <DataMember()>
    Public Property ModelUID As Guid

    <DataMember()>
    Public Property ModelShortName As String

    <DataMember()>
    Public Property ModelValueType As AbrechnungsmodellWerteTypen

    <DataMember()>
    Public Property ModelWageTypeKey As Integer

    <DataMember()>
    Public Property ModelColor As Integer

    <DataMember()>
    Public Property PrintGroup As String

    <DataMember()>
    Public Property PrintSort As Integer

    <DataMember()>
    Public Property Value As Double

    <DataMember()>
    Public Property Factor As Double

    ''' <summary>
    ''' TimeRange is a structure, so items read from this list are copies and changing one leaves
    ''' the stored entry as it was.
    ''' </summary>
    <DataMember()>
    Public Property TimeRanges As List(Of TimeRange)

#End Region

End Class
End Namespace
