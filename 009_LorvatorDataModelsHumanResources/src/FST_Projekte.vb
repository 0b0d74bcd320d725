' Holds one project record as plain data: scalar values plus references to related records. The
' constructor sets every collection-valued property to an empty set, while every single-valued
' reference starts as Nothing until a caller or data layer assigns it. The class refers to its own
' type in four ways, through two collections and two single references. No method here checks or
' derives any value, so any rule about how the properties relate to each other is kept outside
' this class.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Public Class FST_Projekte

    Public Sub New()
        ' A HashSet judges duplicates by the element type's Equals, so adding an element that
        ' compares equal to one already present leaves the set unchanged.
        Me.ADR_Zeiten = New HashSet(Of ADR_Zeiten)
        FST_Projekte1 = New HashSet(Of FST_Projekte)
        FST_Projekte11 = New HashSet(Of FST_Projekte)
        Me.Standardbedarfe = New HashSet(Of Standardbedarfe)
        Me.ProjektMitglieder = New HashSet(Of ProjektMitglieder)
        Me.ProjektTeams = New HashSet(Of ProjektTeams)
        Me.TaskVorlagen = New HashSet(Of TaskVorlagen)
        Me.Termine = New HashSet(Of Termine)
        Me.Tasks = New HashSet(Of Tasks)
        Me.Kundenprojekte = New HashSet(Of Kundenprojekte)
        Me.Epics = New HashSet(Of Epics)
    End Sub

    ''' <summary>
    ''' ProjektUID and ErstellerUID are plain Guid values and can never be Nothing, unlike the Guid
    ''' properties declared as Nullable(Of Guid). Budget, StdKosten, Start and Ende likewise use
    ''' Nullable so that "no value" can be told apart from zero or a default date.
    ''' </summary>
    Public Property ProjektUID As System.Guid
    Public Property ProjektID As Integer
    Public Property Bezeichnung As String
    Public Property Beschreibung As String
    Public Property Status As Integer
    Public Property Kunde As String
    Public Property KundenID As String
    Public Property Budget As Nullable(Of Double)
    Public Property StdKosten As Nullable(Of Double)
    Public Property Storno As Boolean
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property ParentProjektUID As Nullable(Of System.Guid)
    Public Property StammProjektUID As Nullable(Of System.Guid)
    Public Property BetriebUID As Nullable(Of System.Guid)
    Public Property AbteilungUID As Nullable(Of System.Guid)
    Public Property StandardKontextUID As Nullable(Of System.Guid)
    Public Property Kürzel As String
    Public Property IdPrefix As String
    Public Property IdSuffix As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Start As Nullable(Of Date)
    Public Property Ende As Nullable(Of Date)
    Public Property TodoledoId As Integer
    Public Property WunderlistId As Integer
    Public Property Auflage As String
    Public Property EmailAdresse As String
    Public Property EmailBetreff As String
    Public Property DokumenteOrdner As String
    Public Property SymbolUID As Nullable(Of System.Guid)
    Public Property StatusUID As Nullable(Of System.Guid)
    Public Property ErstellerUID As System.Guid
    Public Property BesitzerUID As Nullable(Of System.Guid)
    Public Property StandardFürSupport As Boolean
    Public Property StandardFürEinfache As Boolean
    Public Property StandardFürInfo As Boolean
    Public Property Standardvorlage As String

    ''' <summary>
    ''' Every navigation property is Overridable, so a subclass can replace its getter and setter.
    ''' </summary>
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten)
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    ''' <summary>
    ''' FST_Projekte1 and FST_Projekte11 are collections of the class's own type, and FST_Projekte2
    ''' and FST_Projekte3 are single references to it. This class does not say which of
    ''' ParentProjektUID or StammProjektUID each of them matches.
    ''' </summary>
    Public Overridable Property FST_Projekte1 As ICollection(Of FST_Projekte)
    Public Overridable Property FST_Projekte2 As FST_Projekte
    Public Overridable Property FST_Projekte11 As ICollection(Of FST_Projekte)
    Public Overridable Property FST_Projekte3 As FST_Projekte
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property TaskKontexte As TaskKontexte
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe)
    Public Overridable Property Symbole As Symbole
    Public Overridable Property ProjektMitglieder As ICollection(Of ProjektMitglieder)
    ''' <summary>
    ''' Two separate references point to ADR_Beschäftigungen, so the same type fills two different
    ''' roles on one project.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property ProjektTeams As ICollection(Of ProjektTeams)
    Public Overridable Property TaskVorlagen As ICollection(Of TaskVorlagen)
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte)
    Public Overridable Property Epics As ICollection(Of Epics)

End Class
