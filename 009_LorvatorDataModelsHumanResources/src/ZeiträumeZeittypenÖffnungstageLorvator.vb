' Defines plain data classes for time periods, their assignments, time types, opening days and one
' record with nullable fields, with no logic beyond storing values. Related records are held
' twice: as Guid key properties and as Overridable navigation properties that point to the related
' objects or collections. For example, FST_ZeiträumeZuordnungen links a ZeitraumUID to a
' BetriebUID and an AbteilungUID, and FST_Zeiträume keeps the reverse collection of those links.
' Nothing here keeps a key value and its matching navigation property in agreement.
Imports Lorvator.Enumerations.HumanResources
Imports System.ComponentModel.DataAnnotations

Public Class FST_Zeiträume
#Region "Constructor"

	Public Sub New()
		' The collection starts as an empty HashSet, so a new instance can take assignments
		' without a null check; adding the same instance twice keeps only one entry.
		FST_ZeiträumeZuordnungen = New HashSet(Of FST_ZeiträumeZuordnungen)()
	End Sub

#End Region

#Region "Properties"

	Public Property ZeitraumUID() As System.Guid
	Public Property Bezeichnung() As String
	Public Property ZeitraumKategorieUID() As System.Guid
	Public Property ZeitraumGruppeUID() As System.Guid
	Public Property Priorität() As Integer
	''' <summary>
	''' Start and Ende are full DateTime values here, while FST_Öffnungstage stores its times as
	''' TimeSpan; nothing checks that Start lies before Ende.
	''' </summary>
	Public Property Start() As System.DateTime
	Public Property Ende() As System.DateTime
	Public Property Storno() As Boolean

#End Region

#Region "Navigation Properties"

	Public Overridable Property FST_ZeitraumGruppen() As FST_ZeitraumGruppen

	Public Overridable Property FST_ZeitraumKategorien() As FST_ZeitraumKategorien

	''' <summary>
	''' The setter is public, so code can replace this collection or set it to Nothing after the
	''' constructor has filled it.
	''' </summary>
	Public Overridable Property FST_ZeiträumeZuordnungen() As ICollection(Of FST_ZeiträumeZuordnungen)

#End Region

End Class

Public Class FST_ZeiträumeZuordnungen
#Region "Constructor"

	Public Sub New()

	End Sub

#End Region

#Region "Properties"

	Public Property ZeitraumUID() As System.Guid
	Public Property BetriebUID() As System.Guid
	Public Property AbteilungUID() As System.Guid

#End Region

#Region "Navigation Properties"

	Public Overridable Property FST_Abteilungen() As FST_Abteilungen

	Public Overridable Property FST_Betriebe() As FST_Betriebe

	''' <summary>
	''' This property and ZeitraumUID describe the same link but are set independently.
	''' </summary>
	Public Overridable Property FST_Zeiträume() As FST_Zeiträume

#End Region

End Class

Public Class FST_Zeittypen
#Region "Constructor"

	Public Sub New()
		' All three collections start empty, so callers can add to them right away.
		ADR_SollzeitenAusnahmen = New HashSet(Of ADR_SollzeitenAusnahmen)()
		ADR_Zeiten = New HashSet(Of ADR_Zeiten)()
		Pläne = New HashSet(Of Pläne)()
	End Sub

#End Region

#Region "Properties"

	Public Property ZeittypUID() As System.Guid
	Public Property ZeittypId() As Integer
	Public Property Bezeichnung() As String
	Public Property Typ() As Integer
	Public Property Farbe() As Integer
	Public Property Zeitkontofaktor() As Double
	Public Property IstPause() As Boolean
	Public Property IstStempelbar() As Boolean
	Public Property Storno() As Boolean

#End Region

#Region "Navigation Properties"

	Public Overridable Property ADR_SollzeitenAusnahmen() As ICollection(Of ADR_SollzeitenAusnahmen)

	Public Overridable Property ADR_Zeiten() As ICollection(Of ADR_Zeiten)

	Public Overridable Property Pläne() As ICollection(Of Pläne)

#End Region

End Class

Public Class FST_Öffnungstage
#Region "Constructor"

	Public Sub New()

	End Sub

#End Region

#Region "Properties"

	Public Property TagUID() As System.Guid
	Public Property BetriebUID() As System.Guid
	Public Property AbteilungUID() As System.Guid
	Public Property Datum() As System.DateTime
	Public Property Vergleichsdatum() As System.DateTime
	Public Property Bezeichnung() As String
	Public Property Typ() As Integer

	''' <summary>
	''' Gibt die Klasse zur Tagsplanung an
	''' </summary>
	Public Property PlanKlasse() As Integer

	''' <summary>
	''' Gibt die Klasse für Auswertungen an
	''' </summary>
	Public Property IstKlasse() As Integer
	''' <summary>
	''' These TimeSpan values are not checked against each other or against Datum.
	''' </summary>
	Public Property Start() As TimeSpan
	Public Property Ende() As TimeSpan
	Public Property ArbeitVon() As TimeSpan
	Public Property ArbeitBis() As TimeSpan
	Public Property IstÖffnungstag() As Boolean

#End Region

#Region "Navigation Properties"

	Public Overridable Property FST_Abteilungen() As FST_Abteilungen

	Public Overridable Property FST_Betriebe() As FST_Betriebe

#End Region

End Class

Public Class Lorvator
#Region "Constructor"

	Public Sub New()

	End Sub

#End Region

#Region "Properties"

	Public Property PRG() As String
	Public Property Passwort() As String
	''' <summary>
	''' These three nullable properties can hold no value at all, unlike the other properties in
	''' this class.
	''' </summary>
	Public Property Aktiv() As Nullable(Of Boolean)
	Public Property ly() As Nullable(Of Short)
	Public Property Version() As String
	Public Property LSD() As Nullable(Of Double)
	Public Property UID() As System.Guid

#End Region

#Region "Navigation Properties"


#End Region

End Class
