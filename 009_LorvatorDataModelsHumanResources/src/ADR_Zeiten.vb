' Defines a partial class whose instances hold one record: Guid keys, timestamps, hour and money
' amounts, flags and integer codes, plus single references and collections pointing to related
' types. It has no behaviour of its own. Callers set and read the auto-implemented properties
' directly, so no order of calls is needed. The only state set at construction is the two
' collection properties, which start as empty HashSet instances.
Imports System
Imports System.Collections.Generic

Partial Public Class ADR_Zeiten
    ''' <summary>
    ''' ZeitUID and ParentUID are plain Guids, so a new instance holds the default Guid in both
    ''' rather than Nothing.
    ''' </summary>
    Public Property ZeitUID As System.Guid
    Public Property ParentUID As System.Guid
    Public Property Buchungsdatum As System.DateTime
    ''' <summary>
    ''' Nullable(Of Guid) keys like this one may be left without a value. Plain Guid keys such as
    ''' BeschäftigungUID, TagesabschnittUID and KostenmodellUID always hold some Guid.
    ''' </summary>
    Public Property ArbeitsplatzUID As Nullable(Of System.Guid)
    Public Property HappeningUID As Nullable(Of System.Guid)
    Public Property TätigkeitUID As Nullable(Of System.Guid)
    Public Property BeschäftigungUID As System.Guid
    Public Property ZeittypUID As Nullable(Of System.Guid)
    Public Property SchichtUID As Nullable(Of System.Guid)
    Public Property TagesabschnittUID As System.Guid
    Public Property KostenmodellUID As System.Guid
    Public Property Einsatztyp As Integer
    Public Property Kommt As Boolean
    Public Property Geht As Boolean
    Public Property ErfasstVon As System.DateTime
    ''' <summary>
    ''' ErfasstBis is nullable while ErfasstVon is not, so a record can carry a start with no end.
    ''' ErfasstStd is a separate Double and is not computed here from the two times.
    ''' </summary>
    Public Property ErfasstBis As Nullable(Of System.DateTime)
    Public Property ErfasstStd As Double
    ''' <summary>
    ''' BisZeitenRunden may be empty while VonZeitenRunden always has a value. Likewise GerundetVon
    ''' and GerundetBis may be empty while GerundetStd always holds a number, and nothing in this
    ''' class keeps these values consistent.
    ''' </summary>
    Public Property VonZeitenRunden As Integer
    Public Property BisZeitenRunden As Nullable(Of Integer)
    Public Property GerundetVon As Nullable(Of System.DateTime)
    Public Property GerundetBis As Nullable(Of System.DateTime)
    Public Property GerundetStd As Double
    Public Property PlanUID As Nullable(Of System.Guid)
    Public Property PlanVon As Nullable(Of System.DateTime)
    Public Property PlanBis As Nullable(Of System.DateTime)
    Public Property PlanStd As Double
    Public Property VonPausenRunden As Integer
    Public Property BisPausenRunden As Integer
    Public Property PausenBerücksichtigung As Integer
    Public Property Pausendauer As Double
    Public Property Stempelpause As Double
    Public Property GerundetStempelpause As Double
    Public Property Planpause As Double
    Public Property Arbeitspause As Double
    Public Property Grundlohn As Double
    Public Property Kosten As Double
    Public Property Notiz As String
    Public Property Einsatzumsatz As Double
    Public Property Abschlag As Double
    Public Property Verzehr As Double
    Public Property TerminalUIDKommt As System.Guid
    Public Property TerminalUIDGeht As Nullable(Of System.Guid)
    Public Property Offen As Boolean
    Public Property Pause As Boolean
    Public Property Exported As Boolean
    Public Property Status As Integer
    Public Property StatusBenutzerUID As System.Guid
    Public Property StatusDate As System.DateTime
    Public Property Erstellt As System.DateTime
    Public Property ErstelltVonUID As System.Guid
    Public Property Geändert As System.DateTime
    Public Property GeändertVonUID As System.Guid
    Public Property Storno As Boolean
    Public Property MitarbeiterAktion As Integer
    Public Property SNFBetrag As Double
    Public Property Einsatzpauschale As Double
    Public Property Tagespauschale As Double
    Public Property VeranstaltungUID As Nullable(Of System.Guid)
    Public Property TOPUID As Nullable(Of System.Guid)
    Public Property ProjektUID As Nullable(Of System.Guid)
    Public Property SubprojektUID As Nullable(Of System.Guid)
    Public Property TaskUID As Nullable(Of System.Guid)
    Public Property Provision As Double
    Public Property EarlyTypKommt As Integer
    Public Property EarlyTypGeht As Integer
    Public Property GeschätztVon As Nullable(Of System.DateTime)
    Public Property GeschätztBis As Nullable(Of System.DateTime)
    Public Property DienstgangStatus As Integer
    ''' <summary>
    ''' Numeric types differ across fields: Single here, Byte for Pausentyp and Ruhepause (range 0
    ''' to 255), and Decimal for the Stunden fields and NSFGrundlohn. An expression mixing Single
    ''' and Decimal yields Single and loses Decimal's exact precision.
    ''' </summary>
    Public Property Anfahrt As Single
    Public Property Rückfahrt As Single
    Public Property Dienstfahrt As Single
    Public Property Pausentyp As Byte
    Public Property Ruhepause As Byte
    Public Property Pausenfaktor As Single
    Public Property StundenNacht1 As Decimal
    Public Property StundenNacht2 As Decimal
    Public Property StundenSonntag As Decimal
    Public Property StundenFeiertag As Decimal
    Public Property StundenBesondererFeiertag As Decimal
    Public Property NSFGrundlohn As Decimal
    Public Property GLKontoUID As Nullable(Of System.Guid)

    ''' <summary>
    ''' Reference properties are Overridable, so a derived class can replace their accessors. Each
    ''' is Nothing until assigned, and none is set from the matching Guid key here.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Happenings As FST_Happenings
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
    Public Overridable Property FST_Zeittypen As FST_Zeittypen
    Public Overridable Property FST_Projekte As FST_Projekte
    ''' <summary>
    ''' Starting as an empty HashSet lets a new instance add items at once without a Nothing check.
    ''' Adding an item the set already contains, by its equality, leaves the set unchanged.
    ''' </summary>
    Public Overridable Property PostZeiten As ICollection(Of PostZeiten) = New HashSet(Of PostZeiten)
    Public Overridable Property Pläne As Pläne
    Public Overridable Property ADR_Zeiten_Leistungen As ICollection(Of ADR_Zeiten_Leistungen) = New HashSet(Of ADR_Zeiten_Leistungen)
    ''' <summary>
    ''' FST_Terminals and FST_Terminals1 are two properties of the same type, alongside two terminal
    ''' Guid fields. Nothing in this class links either property to either key or keeps them in
    ''' step.
    ''' </summary>
    Public Overridable Property FST_Terminals As FST_Terminals
    Public Overridable Property FST_Terminals1 As FST_Terminals
    Public Overridable Property GLKonten As GLKonten

End Class
