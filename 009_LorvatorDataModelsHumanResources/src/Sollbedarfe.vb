' Describes one Sollbedarfe record: Guid keys for the owning Betrieb and optional Zeitraum links,
' a display block, per-weekday and holiday time windows with counts, and optional Umsatz and
' Tagesinfo ranges. Each Guid key has a matching Overridable reference property. Child
' SollbedarfKompetenzbedarfe rows point back through SollbedarfUID. The class holds data only and
' runs no logic.
Imports System
Imports System.Collections.Generic

Public Class Sollbedarfe
    ''' <summary>
    ''' Creating the collection here means a new instance can add child rows at once without a
    ''' Nothing check; the setter can still replace it.
    ''' </summary>
    Public Sub New()
        Me.SollbedarfKompetenzbedarfe = New HashSet(Of SollbedarfKompetenzbedarfe)
    End Sub

    Public Property SollbedarfUID As Guid
    Public Property BetriebUID As Guid
    Public Property ZeitraumUID As Guid?
    Public Property ZeitraumKategorieUID As Guid?
    Public Property ZeitraumGruppeUID As Guid?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Sort As Integer
    Public Property Farbe As Integer
    Public Property GültigVon As Date?
    Public Property GültigBis As Date?
    Public Property Bedarfstyp As Integer
    Public Property AnzahlMitarbeiter As Integer

    ''' <summary>
    ''' Each weekday block follows the same shape: an Integer, an optional start and end TimeSpan,
    ''' and an Integer count. Nothing in Von or Bis leaves that time unset.
    ''' </summary>
    Public Property Mo As Integer
    Public Property MoVon As TimeSpan?
    Public Property MoBis As TimeSpan?
    Public Property MoMitarbeiter As Integer

    Public Property Di As Integer
    Public Property DiVon As TimeSpan?
    Public Property DiBis As TimeSpan?
    Public Property DiMitarbeiter As Integer

    Public Property Mi As Integer
    Public Property MiVon As TimeSpan?
    Public Property MiBis As TimeSpan?
    Public Property MiMitarbeiter As Integer

    ''' <summary>
    ''' Do is a Visual Basic keyword, so this name needs the brackets; DoVon and the other Do fields
    ''' do not.
    ''' </summary>
    Public Property [Do] As Integer
    Public Property DoVon As TimeSpan?
    Public Property DoBis As TimeSpan?
    Public Property DoMitarbeiter As Integer

    Public Property Fr As Integer
    Public Property FrVon As TimeSpan?
    Public Property FrBis As TimeSpan?
    Public Property FrMitarbeiter As Integer

    Public Property Sa As Integer
    Public Property SaVon As TimeSpan?
    Public Property SaBis As TimeSpan?
    Public Property SaMitarbeiter As Integer

    Public Property So As Integer
    Public Property SoVon As TimeSpan?
    Public Property SoBis As TimeSpan?
    Public Property SoMitarbeiter As Integer

    ''' <summary>
    ''' The holiday field names are not uniform (VorFeiertageVon next to VorFeiertagBis), so any
    ''' name-based mapping must use these exact spellings.
    ''' </summary>
    Public Property VorFeiertagen As Integer
    Public Property VorFeiertageVon As TimeSpan?
    Public Property VorFeiertagBis As TimeSpan?
    Public Property VorFeiertagMitarbeiter As Integer

    Public Property AnFeiertagen As Integer
    Public Property AnFeiertagenVon As TimeSpan?
    Public Property AnFeiertagenBis As TimeSpan?
    Public Property AnFeiertagenMitarbeiter As Integer

    ''' <summary>
    ''' The Boolean and the Decimal range sit side by side; the class itself never checks AbUmsatz
    ''' against BisUmsatz.
    ''' </summary>
    Public Property VonUmsatzAbhängig As Boolean
    Public Property AbUmsatz As Decimal
    Public Property BisUmsatz As Decimal

    ''' <summary>
    ''' Nothing in the nullable type key still leaves the Integer range fields with their own
    ''' values.
    ''' </summary>
    Public Property AbhängigerTagesinfoTypUID As Guid?
    Public Property TagesinfoVon As Integer
    Public Property TagesinfoBis As Integer

    Public Property Hinweis As String

    Public Property AbteilungUID As Guid
    Public Property ArbeitsplatzUID As Guid
    Public Property TätigkeitUID As Guid

    ' Operatoren
    Public Property ZeitraumKategorieOperator As Integer
    ''' <summary>
    ''' The three operators are plain Integers, and no meanings for their values are defined in this
    ''' class.
    ''' </summary>
    Public Property ZeitraumGruppeOperator As Integer
    Public Property ZeitraumOperator As Integer


    ''' <summary>
    ''' These references repeat the Guid keys above, so a change to either the key or the reference
    ''' should keep the two in step.
    ''' </summary>
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Infotypen As FST_Infotypen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Zeiträume As Zeiträume
    Public Overridable Property SollbedarfKompetenzbedarfe As ICollection(Of SollbedarfKompetenzbedarfe)
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
End Class
