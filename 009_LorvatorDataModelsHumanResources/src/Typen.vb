''' <summary>
''' Holds one record with a Guid key, text fields Bezeichnung, Kürzel and Notiz, integer SortId,
''' Farbe and Typ values, a Boolean Storno flag, and an optional link to a Symbole record. All other
''' properties are collections of related records of many kinds. The constructor fills each
''' collection with an empty HashSet, so a new instance can collect related items at once. The
''' single Symbole reference is not set by the constructor and starts as Nothing.
''' </summary>
Public Class Typen
    Public Sub New()
        ' Every collection property gets a set here, so code can call Add on a new instance
        ' without a null check. HashSet ignores an item it already holds (by Equals), so adding
        ' the same object twice leaves one entry.
        Me.Ereignisse = New HashSet(Of Ereignisse)
        Me.TaskVorlagen = New HashSet(Of TaskVorlagen)
        Me.Geldkonten = New HashSet(Of Geldkonten)
        Me.KundenKontaktaufnahmen = New HashSet(Of KundenKontaktaufnahmen)
        Me.TaskVorlagenActions = New HashSet(Of TaskVorlagenActions)
        Me.TaskActions = New HashSet(Of TaskActions)
        Me.ADR_Familienmitglieder = New HashSet(Of ADR_Familienmitglieder)
        Me.ProContras = New HashSet(Of ProContras)
        Me.Lizenzschlüssel = New HashSet(Of Lizenzschlüssel)
        Me.Versandinfos = New HashSet(Of Versandinfos)
        Me.Personenverbindungen = New HashSet(Of Personenverbindungen)
        Me.FST_Mitarbeiterrollen1 = New HashSet(Of FST_Mitarbeiterrollen)
        Me.Verträge = New HashSet(Of Verträge)
        Me.Kundenprojekte = New HashSet(Of Kundenprojekte)
        Me.Tasks = New HashSet(Of Tasks)
        Me.Pins = New HashSet(Of Pins)
        Me.SimpleListItems = New HashSet(Of SimpleListItems)
        Me.ADR_Zeiten_Leistungen = New HashSet(Of ADR_Zeiten_Leistungen)
        Me.FST_Abrechnungsmodelle_Typen = New HashSet(Of FST_Abrechnungsmodelle_Typen)
        Me.Räume = New HashSet(Of Räume)
        Me.Notizen = New HashSet(Of Notizen)
        Me.SimpleLists = New HashSet(Of SimpleLists)
        Me.Raumreservierungen = New HashSet(Of Raumreservierungen)
        Me.EventFunctions = New HashSet(Of EventFunctions)
        Me.MapMarker = New HashSet(Of MapMarker)
        Me.Abrechnungsläufe = New HashSet(Of Abrechnungsläufe)
        Me.ADR_Favoriten = New HashSet(Of ADR_Favoriten)
        Me.Budgets = New HashSet(Of Budgets)
        Me.GLKonten = New HashSet(Of GLKonten)
        Me.TaskGoals = New HashSet(Of TaskGoals)
        Me.Konnektoren = New HashSet(Of Konnektoren)
        Me.Aufgabenmappen = New HashSet(Of Aufgabenmappen)
        Me.Roadmaps = New HashSet(Of Roadmaps)
        Me.Epics = New HashSet(Of Epics)
        Me.FST_Abrechnungsmodelle = New HashSet(Of FST_Abrechnungsmodelle)
        Me.FST_Abrechnungsmodelle_Modellarten = New HashSet(Of FST_Abrechnungsmodelle_Modellarten)
    End Sub

    ''' <summary>
    ''' The constructor does not set this, so a new instance carries Guid.Empty until a caller
    ''' assigns a key; two new instances therefore share the same value.
    ''' </summary>
    Public Property TypUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    ''' <summary>
    ''' Stored as a plain Integer; nothing in this class checks its range.
    ''' </summary>
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    Public Property Typ As Integer
    Public Property Notiz As String
    ''' <summary>
    ''' Nothing means no symbol is linked. This key and the Symbole property below are separate
    ''' values, so setting one does not update the other within this class.
    ''' </summary>
    Public Property SymbolUID As Nullable(Of System.Guid)
    ''' <summary>
    ''' Left as Nothing by the constructor, unlike the collections, so check for Nothing before
    ''' reading through it.
    ''' </summary>
    Public Overridable Property Symbole As Symbole
    ''' <summary>
    ''' Overridable lets a derived class replace the accessor of each navigation property. The
    ''' setters are public, so a caller can swap in another collection or Nothing, which removes the
    ''' empty-set guarantee from the constructor.
    ''' </summary>
    Public Overridable Property Ereignisse As ICollection(Of Ereignisse)
    Public Overridable Property TaskVorlagen As ICollection(Of TaskVorlagen)
    Public Overridable Property Geldkonten As ICollection(Of Geldkonten)
    Public Overridable Property KundenKontaktaufnahmen As ICollection(Of KundenKontaktaufnahmen)
    Public Overridable Property TaskVorlagenActions As ICollection(Of TaskVorlagenActions)
    Public Overridable Property TaskActions As ICollection(Of TaskActions)
    Public Overridable Property ADR_Familienmitglieder As ICollection(Of ADR_Familienmitglieder)
    Public Overridable Property ProContras As ICollection(Of ProContras)
    Public Overridable Property Lizenzschlüssel As ICollection(Of Lizenzschlüssel)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos)
    Public Overridable Property Personenverbindungen As ICollection(Of Personenverbindungen)
    Public Overridable Property FST_Mitarbeiterrollen1 As ICollection(Of FST_Mitarbeiterrollen)
    Public Overridable Property Verträge As ICollection(Of Verträge)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Pins As ICollection(Of Pins)
    Public Overridable Property SimpleListItems As ICollection(Of SimpleListItems)
    Public Overridable Property ADR_Zeiten_Leistungen As ICollection(Of ADR_Zeiten_Leistungen)
    Public Overridable Property FST_Abrechnungsmodelle_Typen As ICollection(Of FST_Abrechnungsmodelle_Typen)
    Public Overridable Property Räume As ICollection(Of Räume)
    Public Overridable Property Notizen As ICollection(Of Notizen)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions)
    Public Overridable Property MapMarker As ICollection(Of MapMarker)
    Public Overridable Property Abrechnungsläufe As ICollection(Of Abrechnungsläufe)
    Public Overridable Property ADR_Favoriten As ICollection(Of ADR_Favoriten)
    Public Overridable Property Budgets As ICollection(Of Budgets)
    Public Overridable Property GLKonten As ICollection(Of GLKonten)
    Public Overridable Property TaskGoals As ICollection(Of TaskGoals)
    Public Overridable Property Konnektoren As ICollection(Of Konnektoren)
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen)
    Public Overridable Property Roadmaps As ICollection(Of Roadmaps)
    Public Overridable Property Epics As ICollection(Of Epics)
    Public Overridable Property FST_Abrechnungsmodelle As ICollection(Of FST_Abrechnungsmodelle)
    Public Overridable Property FST_Abrechnungsmodelle_Modellarten As ICollection(Of FST_Abrechnungsmodelle_Modellarten)

End Class
