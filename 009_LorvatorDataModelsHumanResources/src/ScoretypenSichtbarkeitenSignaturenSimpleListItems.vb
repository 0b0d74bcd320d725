' Entity classes for score types, visibility links, signatures with their standards, and simple
' list items, each holding key and value properties plus Overridable navigation properties that
' point to related objects. Key properties and navigation properties are separate auto-properties,
' so setting one never updates the other. Collection navigations start as empty HashSets, so a new
' instance can be added to at once without a Nothing check. With Option Strict Off, implicit
' narrowing conversions and late binding are allowed when these properties are assigned.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic


Public Class Scoretypen
    Public Property TypUID As System.Guid
    Public Property Diagrammwert As Integer
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property InGesamtscore As Integer
    Public Property Storno As Boolean
    Public Property Standardfaktor As Single
    Public Property Standardwert As Single
    Public Property Bezeichnung As String
    Public Property Kürzel As String

    ''' <summary>
    ''' These collections are HashSets and the class does not override Equals, so duplicates are
    ''' found by reference. The same object added twice is kept once, but two distinct objects with
    ''' equal keys are both kept.
    ''' </summary>
    Public Overridable Property ObjektScores As ICollection(Of ObjektScores) = New HashSet(Of ObjektScores)
    Public Overridable Property ScoreCardTypen As ICollection(Of ScoreCardTypen) = New HashSet(Of ScoreCardTypen)

End Class

Public Class Sichtbarkeiten
    Public Property SichtbarkeitUID As System.Guid
    Public Property BetriebUID As System.Guid
    ''' <summary>
    ''' BetriebUID and AbteilungUID are non-nullable Guids, so a row always carries both keys. The
    ''' FST_Abteilungen and FST_Betriebe references below stay Nothing until they are assigned.
    ''' </summary>
    Public Property AbteilungUID As System.Guid
    Public Property LinkUID As System.Guid
    Public Property LinkTyp As Integer

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe

End Class

Public Class Signaturen
    Public Property SignaturUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Sort As Integer
    Public Property Test As String
    ''' <summary>
    ''' Both validity bounds are nullable, so either end of the range can be left open.
    ''' </summary>
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property SignaturStandards As ICollection(Of SignaturStandards) = New HashSet(Of SignaturStandards)

End Class

Public Class SignaturStandards
    Public Property StandardUID As System.Guid
    Public Property SignaturUID As System.Guid
    ''' <summary>
    ''' Unlike SignaturUID, KategorieUID is nullable, so a standard must have a signature key but
    ''' may have no category.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property Funktion As Integer
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Signaturen As Signaturen

End Class

Public Class SimpleListItems
    Public Property EintragUID As System.Guid
    Public Property ErstelltVonUID As System.Guid
    Public Property ErledigtVonUID As Nullable(Of System.Guid)
    Public Property SimpleListUID As Nullable(Of System.Guid)
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property LinkTyp As Integer
    Public Property LinkUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Sort As Integer
    Public Property Status As Integer
    Public Property Anzahl As Integer
    ''' <summary>
    ''' Preis is a nullable Decimal, while PreisPlan and PreisIst below are Single, which holds
    ''' about seven significant digits. Copying a value from Preis into them can round it.
    ''' </summary>
    Public Property Preis As Nullable(Of Decimal)
    Public Property Notiz As String
    Public Property Kommentar As String
    Public Property Sichtbarkeit As Integer
    Public Property Privat As Boolean
    Public Property ErstelltAm As Date
    Public Property ErledigtAm As Nullable(Of Date)
    ''' <summary>
    ''' ParentUID and RootUID are nullable keys of further items of this same class. The
    ''' self-referencing navigations SimpleListItems1, SimpleListItems2, SimpleListItems3 and
    ''' SimpleListItems11 are plain properties, and this class never fills them from these keys.
    ''' </summary>
    Public Property ParentUID As Nullable(Of System.Guid)
    Public Property RootUID As Nullable(Of System.Guid)
    Public Property BearbeiterUID As Nullable(Of System.Guid)
    Public Property AssistentUID As Nullable(Of System.Guid)
    Public Property PartnerUID As Nullable(Of System.Guid)
    Public Property Farbe As Integer
    Public Property IstFavorit As Integer
    Public Property IstVorlage As Integer
    Public Property Markierung As Integer
    Public Property Priorität As Integer
    Public Property PreisPlan As Single
    Public Property PreisIst As Single
    Public Property AnzahlPlan As Integer

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Typen As Typen
    Public Overridable Property SimpleLists As SimpleLists
    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen3 As ADR_Beschäftigungen
    Public Overridable Property Kunden As Kunden
    Public Overridable Property SimpleListItems1 As ICollection(Of SimpleListItems) = New HashSet(Of SimpleListItems)
    Public Overridable Property SimpleListItems2 As SimpleListItems
    Public Overridable Property SimpleListItems11 As ICollection(Of SimpleListItems) = New HashSet(Of SimpleListItems)
    Public Overridable Property SimpleListItems3 As SimpleListItems

End Class
