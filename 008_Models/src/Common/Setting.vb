' Data contract for one setting, serialized through its DataMember attributes. It ties a typed
' string value, together with a system id and a value group, to a linked object identified by Guid
' and link type.
Imports System.Runtime.Serialization
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Common
''' <summary>
''' Diese Klasse wird für den Im- und Export verwendet.
''' </summary>
<DataContract()> Public Class Setting

    <DataMember()> Property SettingUID() As Guid

    <DataMember()> Property LinkUID() As Guid

    <DataMember()> Property LinkTyp() As EinstellungenLinkTypen

    <DataMember()> Property Typ() As Einstellungstypen

    <DataMember()> Property SystemId() As String

    <DataMember()> Property Value() As String

    <DataMember()> Property ValueGroup() As String

End Class

End Namespace
