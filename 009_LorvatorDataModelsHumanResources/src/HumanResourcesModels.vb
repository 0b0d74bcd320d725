' Plain data classes describe roadmaps, rooms, reviews, saved grid layouts and score cards, with
' no logic of their own. Each class has a Guid key and Guid foreign-key properties. A nullable
' Guid marks an optional link and a plain Guid a required one. Related objects are reached through
' Overridable navigation properties that pair with those keys.
Imports System.ComponentModel.DataAnnotations
#Region "Standard Models"

#End Region

#Region "Adhoc Models"

#End Region

#Region "Complex Models"

''' <summary>
''' Roadmaps has two self-references, ParentUID and RootUID. It also has two pairs of a Roadmaps
''' collection and a single Roadmaps reference. This class does not say which pair belongs to which
''' key.
''' </summary>
Public Class Roadmaps
    Public Property RoadmapUID As System.Guid
    Public Property ParentUID As Nullable(Of System.Guid)
    Public Property RootUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property StatusUID As Nullable(Of System.Guid)
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property KundeUID As Nullable(Of System.Guid)
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Start As Nullable(Of Date)
    Public Property Ende As Nullable(Of Date)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Notiz As String

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Typen As Typen
    Public Overridable Property Kunden As Kunden
    ''' <summary>
    ''' Each collection starts as an empty HashSet, so callers can add items without a Nothing
    ''' check. No Equals override is shown, so adding the same instance twice keeps one entry.
    ''' </summary>
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen) = New HashSet(Of Aufgabenmappen)
    Public Overridable Property Goalzuweisungen As ICollection(Of Goalzuweisungen) = New HashSet(Of Goalzuweisungen)
    Public Overridable Property Roadmaps1 As ICollection(Of Roadmaps) = New HashSet(Of Roadmaps)
    Public Overridable Property Roadmaps2 As Roadmaps

    Public Overridable Property Roadmaps11 As ICollection(Of Roadmaps) = New HashSet(Of Roadmaps)
    Public Overridable Property Roadmaps3 As Roadmaps

    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)

End Class

''' <summary>
''' BetriebUID is a plain Guid, so every room needs an FST_Betriebe link. Its type, category and
''' group links are optional.
''' </summary>
Public Class Räume
    Public Property RaumUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' Either validity date may be Nothing, which leaves that end of the range open.
    ''' </summary>
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Typen As Typen
    Public Overridable Property Raumkonditionen As ICollection(Of Raumkonditionen) = New HashSet(Of Raumkonditionen)
    Public Overridable Property Tischpläne As ICollection(Of Tischpläne) = New HashSet(Of Tischpläne)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen) = New HashSet(Of Raumreservierungen)

End Class

''' <summary>
''' Rückblicke has no navigation properties and is linked to no other class here.
''' </summary>
Public Class Rückblicke
    Public Property RückblickUID As System.Guid
    Public Property Datum As System.DateTime
    Public Property Notiz As String

End Class

''' <summary>
''' A saved layout belongs to one user through BenutzerUID and is picked by GridName. Schema holds
''' the stored layout as a string.
''' </summary>
Public Class Schemen
    Public Property SchemaUID As System.Guid
    Public Property BenutzerUID As System.Guid
    Public Property GridName As String
    Public Property Bezeichnung As String
    Public Property Schema As String
    ''' <summary>
    ''' Standard, Version, Überschreibbar and FürAlle are plain values with no rules enforced in
    ''' this class.
    ''' </summary>
    Public Property Standard As Boolean
    Public Property Version As Integer
    Public Property Überschreibbar As Boolean
    Public Property FürAlle As Boolean

    Public Overridable Property FST_Benutzer As FST_Benutzer

End Class

Public Class ScoreCards
    Public Property CardUID As System.Guid
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Storno As Boolean
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Notiz As String

    Public Overridable Property ScoreCardTypen As ICollection(Of ScoreCardTypen) = New HashSet(Of ScoreCardTypen)

End Class

''' <summary>
''' ScoreCardTypen links one ScoreCards row to one Scoretypen row through two required keys. It also
''' has its own key ZuweisungUID and carries per-link Standardwert and Standardfaktor values.
''' </summary>
Public Class ScoreCardTypen
    Public Property ZuweisungUID As System.Guid
    Public Property CardUID As System.Guid
    Public Property TypUID As System.Guid
    Public Property Standardwert As Single
    Public Property Standardfaktor As Single

    Public Overridable Property ScoreCards As ScoreCards
    Public Overridable Property Scoretypen As Scoretypen

End Class

#End Region
