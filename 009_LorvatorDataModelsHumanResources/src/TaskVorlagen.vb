' Task template record that ties a project, Betrieb and Abteilung through required Guids. It can
' also point, through nullable Guids, to a Kontext, Typ, Bearbeiter, Team and parent or Stamm
' template. Each Guid sits beside an Overridable reference to the matching object. Child
' collections hold actions, visibility entries and Autoanlagen records.
Imports System.ComponentModel.DataAnnotations
Public Class TaskVorlagen

    Public Property VorlageUID As System.Guid
    ''' <summary>
    ''' Nullable self-keys, where Nothing means no parent or Stamm template. The non-nullable
    ''' ProjektUID, BetriebUID and AbteilungUID always hold a value.
    ''' </summary>
    Public Property ParentUID As Nullable(Of System.Guid)
    Public Property StammUID As Nullable(Of System.Guid)
    Public Property ProjektUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property KontextUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property Titel As String
    Public Property IdPrefix As String
    Public Property Id As Integer
    Public Property Stars As Integer
    Public Property Markierung As Integer
    ''' <summary>
    ''' The name is bracketed because Step is a Visual Basic keyword.
    ''' </summary>
    Public Property [Step] As Integer
    Public Property Prio As Integer
    Public Property Privat As Integer
    ''' <summary>
    ''' Decimal keeps plan durations and money amounts exact in base ten, avoiding binary
    ''' floating-point rounding.
    ''' </summary>
    Public Property PlanDauerStd As Decimal
    Public Property PlanDauerTage As Decimal
    Public Property Plankosten As Decimal
    Public Property Preis As Decimal
    ''' <summary>
    ''' Text, RTFText and HTMLText are independent Strings, and nothing in this class keeps them in
    ''' step.
    ''' </summary>
    Public Property Text As String
    Public Property RTFText As String
    Public Property HTMLText As String
    Public Property Projektauswahl As Integer
    Public Property BearbeiterUID As Nullable(Of System.Guid)
    Public Property TeamUID As Nullable(Of System.Guid)
    Public Property Farbe As Integer

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Projekte As FST_Projekte
    Public Overridable Property Typen As Typen
    Public Overridable Property TaskKontexte As TaskKontexte
    ''' <summary>
    ''' Two collections and two single TaskVorlagen references let a template refer to other
    ''' templates. The numbered names do not say which of ParentUID or StammUID each one follows.
    ''' </summary>
    Public Overridable Property TaskVorlagen1 As ICollection(Of TaskVorlagen) = New HashSet(Of TaskVorlagen)
    Public Overridable Property TaskVorlagen2 As TaskVorlagen
    Public Overridable Property TaskVorlagen11 As ICollection(Of TaskVorlagen) = New HashSet(Of TaskVorlagen)
    Public Overridable Property TaskVorlagen3 As TaskVorlagen
    ''' <summary>
    ''' These collections also start empty, so they are never Nothing on a new instance unless
    ''' reassigned.
    ''' </summary>
    Public Overridable Property TaskVorlagenActions As ICollection(Of TaskVorlagenActions) = New HashSet(Of TaskVorlagenActions)
    Public Overridable Property TaskVorlagenSichtbarkeiten As ICollection(Of TaskVorlagenSichtbarkeiten) = New HashSet(Of TaskVorlagenSichtbarkeiten)
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Teams As FST_Teams
    Public Overridable Property Autoanlagen As ICollection(Of Autoanlagen) = New HashSet(Of Autoanlagen)

End Class
