' Holds one contract record as plain properties: Guid keys, number parts, validity dates, amounts
' and settings, plus object and collection properties pointing at related records. No member has
' logic, so every value is set from outside. Related contracts appear as three pairs of a
' collection and a single reference of the same type, next to the nullable keys SammelvertragUID,
' ParentVertragUID and RootVertragUID. Nothing in this class ties a pair to a particular key.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class Verträge
    Public Property VertragUID As Guid
    Public Property KundeUID As Guid
    Public Property ErstellerUID As Guid
    Public Property SammelvertragUID As Nullable(Of Guid)
    Public Property VertragPräfix As String
    Public Property VertragNr As Int32
    Public Property VertragSuffix As String
    Public Property Bezeichnung As String
    Public Property SortId As Int32
    Public Property AusgegebenAm As Date
    Public Property GültigAb As Date
    ''' <summary>
    ''' Nullable, unlike GültigAb, so a contract can be stored without an end date.
    ''' </summary>
    Public Property GültigBis As Date?
    Public Property ErstelltAm As Date
    ''' <summary>
    ''' The three amounts are Single values set independently. Nothing here computes BetragBrutto
    ''' from BetragNetto and BetragMwSt or keeps them consistent.
    ''' </summary>
    Public Property BetragNetto As Single
    Public Property BetragMwSt As Single
    Public Property BetragBrutto As Single
    Public Property IntervallTyp As Integer
    Public Property Fälligkeitstag As Integer
    Public Property Zahltyp As Integer
    Public Property Erlöskonto As Int32
    Public Property StatusUID As Nullable(Of Guid)
    Public Property FirmaUID As Nullable(Of Guid)
    Public Property BetriebUID As Nullable(Of Guid)
    Public Property BankverbindungUID As Nullable(Of Guid)
    Public Property BrauchtRechnung As Boolean
    Public Property Kreditor As String
    Public Property Debitor As String
    Public Property Verwendungszweck1 As String
    Public Property Verwendungszweck2 As String
    Public Property Fälligkeitsmonat As Integer
    Public Property TypUID As Nullable(Of Guid)
    Public Property ParentVertragUID As Nullable(Of Guid)
    Public Property RootVertragUID As Nullable(Of Guid)
    Public Property Buchungsart As Integer
    Public Property GLKontoUID As Nullable(Of Guid)
    Public Property Storno As Boolean
    Public Property InklusivStundenTelefon As Single
    Public Property InklusivStundenFernwartung As Single
    ''' <summary>
    ''' Overridable, so a derived type can override these navigation properties.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Typen As Typen
    ''' <summary>
    ''' Each collection starts as an empty HashSet, so a new instance holds an empty set rather than
    ''' Nothing, and the same object added twice is kept once.
    ''' </summary>
    Public Overridable Property Buchungen As ICollection(Of Buchungen) = New HashSet(Of Buchungen)
    Public Overridable Property GLKonten As GLKonten
    Public Overridable Property Bankverbindungen As Bankverbindungen
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kundenbetriebe As Kundenbetriebe
    Public Overridable Property Kundenfirmen As Kundenfirmen
    Public Overridable Property Mahnungen As ICollection(Of Mahnungen) = New HashSet(Of Mahnungen)
    Public Overridable Property Verträge1 As ICollection(Of Verträge) = New HashSet(Of Verträge)
    Public Overridable Property Verträge2 As Verträge
    Public Overridable Property Verträge11 As ICollection(Of Verträge) = New HashSet(Of Verträge)
    Public Overridable Property Verträge3 As Verträge
    Public Overridable Property Verträge12 As ICollection(Of Verträge) = New HashSet(Of Verträge)
    Public Overridable Property Verträge4 As Verträge
    Public Overridable Property Vertragsobjekte As ICollection(Of Vertragsobjekte) = New HashSet(Of Vertragsobjekte)
End Class
