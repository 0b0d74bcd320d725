' Data-contract record of a single absence day, holding the date, its hours and the absence type's
' UID, names and color.
Imports System.Runtime.Serialization

Namespace Settlements
<DataContract()>
Public Class SettlementAbsence

#Region " Properties "

    <DataMember()>
    Public Property Day As Date

    <DataMember()>
    Public Property Hours As Double

    <DataMember()>
    Public Property TypeUID As Guid

    <DataMember()>
    Public Property TypeName As String

    <DataMember()>
    Public Property TypeShortName As String

    <DataMember()>
    Public Property TypeColor As Integer

#End Region

End Class
End Namespace
