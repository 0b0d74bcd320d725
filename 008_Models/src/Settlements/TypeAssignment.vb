' Data-contract link between a settlement model and a type, with its own AssignmentUID and the
' type's color, name, sort id and TypTypen category alongside the model and type UIDs.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Settlements
<DataContract()>
Public Class TypeAssignment

#Region " Properties "

    <DataMember()>
    Public Property AssignmentUID As Guid

    <DataMember()>
    Public Property ModelUID As Guid

    <DataMember()>
    Public Property TypeUID As Guid

    <DataMember()>
    Public Property TypeColor As Integer

    <DataMember()>
    Public Property TypeName As String

    <DataMember()>
    Public Property TypeSortId As Integer

    <DataMember()>
    Public Property TypeType As TypTypen

#End Region

End Class
End Namespace
