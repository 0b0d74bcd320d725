' Defines plain data classes for inclination sectors, their assignment to models, grades with
' their grade types, and notification log entries. Classes refer to each other both through Guid
' key properties and through object-valued properties, for example a Noten holds NotenartUID and
' also a Notenarten object, while Notenarten holds a collection of Noten. No code here keeps a key
' and its matching object in step. Constructors only prepare collections, and callers set all
' other state.
Option Explicit On
Option Strict On

Imports System.ComponentModel.DataAnnotations
Imports HumanResourcesEnums
#Region "HumanResources"
Public Class Neigungssektoren
	Public Property SektorUID As System.Guid
	Public Property Titel As String
	Public Property Kürzel As String
	Public Property Buchstabe As String
	Public Property SortId As Integer
	Public Property Farbe As Integer
	Public Property Storno As Boolean
	''' <summary>
	''' GültigAb and GültigBis are nullable, so either bound of the validity period may be absent.
	''' </summary>
	Public Property GültigAb As Nullable(Of Date)
	Public Property GültigBis As Nullable(Of Date)
	Public Property Stichpunkte As String
	Public Property Text As String
	Public Property Beschreibung As String

	Public Sub New()
		' Collections start as empty HashSets so a new instance can be iterated or added to
		' without a null check, though a caller can still replace them through the setter.
		Me.NeigungssektorenZuordnungen = New HashSet(Of NeigungssektorenZuordnungen)()
		Me.Antwortmöglichkeiten = New HashSet(Of Antwortmöglichkeiten)()
	End Sub

	Public Overridable Property NeigungssektorenZuordnungen As ICollection(Of NeigungssektorenZuordnungen)
	Public Overridable Property Antwortmöglichkeiten As ICollection(Of Antwortmöglichkeiten)

End Class
Public Class NeigungssektorenZuordnungen
	Public Property ZuordnungUID As System.Guid
	''' <summary>
	''' ModellUID and SektorUID correspond to the Neigungsmodelle and Neigungssektoren object
	''' properties below.
	''' </summary>
	Public Property ModellUID As System.Guid
	Public Property SektorUID As System.Guid
	Public Property Position As Integer

	Public Sub New()
	End Sub

	Public Overridable Property Neigungsmodelle As Neigungsmodelle
	Public Overridable Property Neigungssektoren As Neigungssektoren

End Class
Public Class Noten
	Public Property NoteUID As System.Guid
	Public Property NotenartUID As System.Guid
	Public Property LebenslaufStationUID As System.Guid
	Public Property ErfasstVon As System.Guid
	Public Property Bemerkung As String
	Public Property ErfasstAm As Date
	Public Property Kommentar As String
	Public Property Notiz As String
	Public Property Wert As Single

	Public Sub New()
	End Sub

	Public Overridable Property LebenslaufStationen As LebenslaufStationen
	Public Overridable Property Notenarten As Notenarten

End Class
Public Class Notenarten
	Public Property NotenartUID As System.Guid
	''' <summary>
	''' Both keys are nullable, so a grade type may have no group or no category, and then Gruppen
	''' or Kategorien has nothing to refer to.
	''' </summary>
	Public Property GruppeUID As Nullable(Of System.Guid)
	Public Property KategorieUID As Nullable(Of System.Guid)
	Public Property Bezeichnung As String
	Public Property Farbe As Integer
	Public Property Kürzel As String
	Public Property SortId As Integer

	Public Sub New()
		' Starts empty for the same reason as the collections in Neigungssektoren.
		Me.Noten = New HashSet(Of Noten)()
	End Sub

	Public Overridable Property Noten As ICollection(Of Noten)
	Public Overridable Property Gruppen As Gruppen
	Public Overridable Property Kategorien As Kategorien

End Class
Public Class NotificationsProtokolle
	Public Property EintragUID As System.Guid
	Public Property BeschäftigungUID As System.Guid
	Public Property LinkUID As System.Guid
	Public Property LinkTyp As Integer
	Public Property Hinweistyp As Integer
	Public Property NotificationZeitpunkt As Nullable(Of Date)
	Public Property ProgId As Integer
	Public Property ErneutErinnernAm As Nullable(Of Date)

	Public Sub New()
	End Sub

	''' <summary>
	''' Object counterpart of BeschäftigungUID.
	''' </summary>
	Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
#End Region
