' Holds a single record as plain properties: GUID keys, text kept as both plain and RTF strings,
' nullable dates and flags, integer codes, and two Double amounts. Overridable reference and
' collection properties link it to related objects, including other instances of its own class.
' The constructor is the only logic: it fills both collection properties with empty HashSets.
Partial Public Class Notizen
    Public Sub New()
        ' Pre-filling the collections lets callers add items to a new instance without a Nothing
        ' check; a HashSet also ignores adding an item that is already in it.
        Notizen1 = New HashSet(Of Notizen)
        Notizen11 = New HashSet(Of Notizen)
    End Sub

    Public Property NotizUID As System.Guid
    Public Property Titel As String
    Public Property Notiz As String
    ''' <summary>
    ''' Datum, Erledigt and Erinnerung can hold no value, so reads need HasValue or
    ''' GetValueOrDefault. Privat is a plain Boolean and starts as False.
    ''' </summary>
    Public Property Datum As Nullable(Of Date)
    Public Property Erledigt As Nullable(Of Boolean)
    Public Property Erinnerung As Nullable(Of Boolean)
    Public Property Privat As Boolean
    Public Property BeschäftigungUID As Nullable(Of System.Guid)
    Public Property BenutzerUID As Nullable(Of System.Guid)
    Public Property LinkTyp As Integer
    Public Property LinkUID As System.Guid
    Public Property ErstellerUID As System.Guid
    Public Property ErstelltDatum As Date
    Public Property NotizRTF As String
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Betrag As Double
    Public Property Wert As Double
    Public Property Sichtbarkeitslevel As Integer
    Public Property AnzeigenIn As Integer
    Public Property MyDayDatum As Nullable(Of Date)
    Public Property BearbeitbarDurch As Integer
    Public Property ParentUID As Nullable(Of System.Guid)
    Public Property RootUID As Nullable(Of System.Guid)
    Public Property Status As Integer
    Public Property SortId As Integer
    Public Property KontextUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    ''' <summary>
    ''' Two collections and two single references are all typed Notizen, so one instance can point
    ''' at others of its own class. Only the collections are pre-filled, so Notizen2 and Notizen3
    ''' start as Nothing.
    ''' </summary>
    Public Overridable Property Notizen1 As ICollection(Of Notizen)
    Public Overridable Property Notizen2 As Notizen
    Public Overridable Property Notizen11 As ICollection(Of Notizen)
    Public Overridable Property Notizen3 As Notizen
    Public Overridable Property TaskKontexte As TaskKontexte
    Public Overridable Property Typen As Typen
End Class
