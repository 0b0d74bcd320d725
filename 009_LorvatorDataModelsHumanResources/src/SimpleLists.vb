' Holds one list record as plain data: GUID keys, text, integer settings and a creation date, plus
' reference properties to related objects and a collection of its items. The class has no logic
' beyond its constructor, and being Partial, it can be extended in other declarations.
Imports System.ComponentModel.DataAnnotations.Schema
Imports HumanResources.Common
Imports System.ComponentModel.DataAnnotations
Imports Lorvator.Enums.HumanResources


Partial Public Class SimpleLists
    ''' <summary>
    ''' Starts the item collection as an empty HashSet, so a new instance can take items at once
    ''' without a check for Nothing.
    ''' </summary>
    Public Sub New()
        Me.SimpleListItems = New HashSet(Of SimpleListItems)
    End Sub

    Public Property ListenUID() As System.Guid
    Public Property BetriebUID() As System.Guid
    Public Property AbteilungUID() As System.Guid
    ''' <summary>
    ''' The Nullable GUID properties can hold no value, while the plain Guid ones fall back to
    ''' Guid.Empty when never assigned.
    ''' </summary>
    Public Property PartnerUID() As System.Nullable(Of System.Guid)
    Public Property Bezeichnung() As String
    Public Property Kürzel() As String
    Public Property Sort() As Integer
    Public Property LinkTyp() As Integer
    Public Property LinkUID() As System.Guid
    Public Property Status() As Integer
    Public Property TypUID() As System.Nullable(Of System.Guid)
    Public Property KategorieUID() As System.Nullable(Of System.Guid)
    Public Property GruppeUID() As System.Nullable(Of System.Guid)
    Public Property BearbeiterUID() As System.Nullable(Of System.Guid)
    Public Property BeobachterUID() As System.Nullable(Of System.Guid)
    Public Property ErstellerUID() As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' An unassigned Date stays at Date.MinValue.
    ''' </summary>
    Public Property ErstelltAm() As Date
    Public Property Farbe() As Integer
    Public Property IstVorlage() As Integer
    Public Property MyDay() As Integer
    Public Property Sichtbarkeit() As Integer
    Public Property TreeTyp() As Integer
    Public Property Notiz() As String

    ''' <summary>
    ''' The constructor sets none of these reference properties, so each stays Nothing until
    ''' assigned. Overridable lets a derived class replace them.
    ''' </summary>
    Public Overridable Property FST_Abteilungen() As FST_Abteilungen
    Public Overridable Property FST_Betriebe() As FST_Betriebe
    Public Overridable Property Kunden() As Kunden
    Public Overridable Property SimpleListItems() As ICollection(Of SimpleListItems)
    ''' <summary>
    ''' Three properties share the type ADR_Beschäftigungen, and each holds its own separate
    ''' reference.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1() As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen2() As ADR_Beschäftigungen
    Public Overridable Property Gruppen() As Gruppen
    Public Overridable Property Kategorien() As Kategorien
    Public Overridable Property Typen() As Typen

End Class
