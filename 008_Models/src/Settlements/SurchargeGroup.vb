' Data-contract description of a surcharge group, with its Guid Id, name, ZuschlagsgruppenAuswahl
' selection and an integer UsableModels value.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Settlements
<DataContract()>
Public Class SurchargeGroup

#Region " Properties "

    <DataMember()>
    Public Property Id As Guid

    <DataMember()>
    Public Property Name As String

    <DataMember()>
    Public Property Selection As ZuschlagsgruppenAuswahl

    <DataMember()>
    Public Property UsableModels As Integer

#End Region

End Class
End Namespace
