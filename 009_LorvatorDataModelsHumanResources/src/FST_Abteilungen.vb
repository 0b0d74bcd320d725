' Defines an Entity Framework entity for one FST_Abteilungen record: ten scalar values plus 53
' collection properties, each holding related entities of another type. The constructor gives
' every collection an empty HashSet, so a freshly created instance can be filled with related
' objects before it is saved. The scalar properties are plain auto-properties, so they start at
' their type defaults (Guid.Empty, 0, False or Nothing) until set. The collections are Overridable
' so that Entity Framework proxies can load related rows when they are first read and can track
' changes to them.
Imports System.Data.Entity
Imports System
Imports System.Collections.Generic
Imports Microsoft.VisualBasic

Partial Public Class FST_Abteilungen
    ''' <summary>
    ''' Puts an empty HashSet into each collection property declared below, in the same order, so
    ''' code that adds to a relationship right after New does not hit a NullReferenceException. A
    ''' HashSet ignores a second Add of an element it already holds, judged by that element type's
    ''' equality. For types that do not override Equals this means reference identity, so re-adding
    ''' the same object does nothing.
    ''' </summary>
    Public Sub New()
        ' ADR_Beschäftigungen is filled here and ADR_Beschäftigungen1 on the next line. They hold
        ' the same element type but are separate sets, so adding an item to one does not add it to
        ' the other.
        Me.ADR_Beschäftigungen = New HashSet(Of ADR_Beschäftigungen)
        Me.ADR_Beschäftigungen1 = New HashSet(Of ADR_Beschäftigungen)
        Me.ADR_Einsetzbarkeiten = New HashSet(Of ADR_Einsetzbarkeiten)
        Me.FST_Arbeitsplätze = New HashSet(Of FST_Arbeitsplätze)
        Me.FST_Benutzerrechte = New HashSet(Of FST_Benutzerrechte)
        Me.FST_DokumentArten = New HashSet(Of FST_DokumentArten)
        Me.FST_SchichtenZuordnungen = New HashSet(Of FST_SchichtenZuordnungen)
        Me.FST_SondertageZuordnungen = New HashSet(Of FST_SondertageZuordnungen)
        Me.FST_Tagesabschnitte = New HashSet(Of FST_Tagesabschnitte)
        Me.FST_TätigkeitenZuordnungen = New HashSet(Of FST_TätigkeitenZuordnungen)
        Me.FST_Vorschlagsgruppen = New HashSet(Of FST_Vorschlagsgruppen)
        Me.FST_ZeiträumeZuordnungen = New HashSet(Of FST_ZeiträumeZuordnungen)
        Me.FST_Zielschwellen = New HashSet(Of FST_Zielschwellen)
        Me.InfoItemSichtbarkeiten = New HashSet(Of InfoItemSichtbarkeiten)
        Me.Kompetenzanforderungen = New HashSet(Of Kompetenzanforderungen)
        Me.Nachrichtenempfänger = New HashSet(Of Nachrichtenempfänger)
        Me.ReservierungsToDos = New HashSet(Of ReservierungsToDos)
        ' These collections are independent of each other. Removing an item from one leaves the
        ' rest untouched, and no code here keeps them consistent.
        Me.FST_Betriebe = New HashSet(Of FST_Betriebe)
        Me.FragebogenZuordnungen = New HashSet(Of FragebogenZuordnungen)
        Me.RessourcenSichtbarkeiten = New HashSet(Of RessourcenSichtbarkeiten)
        Me.FST_InfotypenZuordnungen = New HashSet(Of FST_InfotypenZuordnungen)
        Me.FST_Projekte = New HashSet(Of FST_Projekte)
        Me.BerufZuordnungen = New HashSet(Of BerufZuordnungen)
        Me.Stellen = New HashSet(Of Stellen)
        Me.Ereignisse = New HashSet(Of Ereignisse)
        Me.Termine = New HashSet(Of Termine)
        Me.FST_Öffnungstage = New HashSet(Of FST_Öffnungstage)
        Me.FST_TeamsZuordnungen = New HashSet(Of FST_TeamsZuordnungen)
        Me.TaskSetSichtbarkeiten = New HashSet(Of TaskSetSichtbarkeiten)
        Me.Sprints = New HashSet(Of Sprints)
        Me.TaskVorlagen = New HashSet(Of TaskVorlagen)
        Me.Reservierungen = New HashSet(Of Reservierungen)
        Me.Geldkonten = New HashSet(Of Geldkonten)
        Me.BesondereTage = New HashSet(Of BesondereTage)
        Me.Planzahlen = New HashSet(Of Planzahlen)
        Me.TaskVorlagenSichtbarkeiten = New HashSet(Of TaskVorlagenSichtbarkeiten)
        Me.Kundensichtbarkeiten = New HashSet(Of Kundensichtbarkeiten)
        ' ADR is a collection of the ADR type, not a single related object, even though its name
        ' is singular.
        Me.ADR = New HashSet(Of ADR)
        Me.Tageskompetenzvorlagen = New HashSet(Of Tageskompetenzvorlagen)
        Me.Versandinfos = New HashSet(Of Versandinfos)
        Me.Tageskompetenzanforderungen = New HashSet(Of Tageskompetenzanforderungen)
        Me.Sollbedarfe = New HashSet(Of Sollbedarfe)
        Me.Tasks = New HashSet(Of Tasks)
        Me.BucketSets = New HashSet(Of BucketSets)
        Me.SimpleLists = New HashSet(Of SimpleLists)
        Me.FST_Abrechnungsmodelle_Standardzuweisungen = New HashSet(Of FST_Abrechnungsmodelle_Standardzuweisungen)
        Me.Urlaubssperrenzuweisungen = New HashSet(Of Urlaubssperrenzuweisungen)
        Me.FST_LohnartenVorgaben = New HashSet(Of FST_LohnartenVorgaben)
        Me.FST_Urlaubsvorgaben = New HashSet(Of FST_Urlaubsvorgaben)
        Me.EventFunctions = New HashSet(Of EventFunctions)
        Me.Budgets = New HashSet(Of Budgets)
        Me.Sichtbarkeiten = New HashSet(Of Sichtbarkeiten)
        ' This is the last collection initialised. Any collection property added to the class also
        ' needs a line here, or it starts as Nothing on new instances.
        Me.FST_Mitarbeiterrollen_Standardzuweisungen = New HashSet(Of FST_Mitarbeiterrollen_Standardzuweisungen)
    End Sub

    ''' <summary>
    ''' AbteilungUID and AbteilungId are both set independently. A new instance starts with
    ''' Guid.Empty and 0 until a value is assigned or loaded.
    ''' </summary>
    Public Property AbteilungUID As System.Guid
    Public Property AbteilungId As Integer
    ''' <summary>
    ''' Bezeichnung, Kürzel and Bemerkung start as Nothing, not as empty strings. Code reading them
    ''' must allow for Nothing.
    ''' </summary>
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    ''' <summary>
    ''' Farbe is stored as a plain Integer. Nothing in this class checks or converts its range.
    ''' </summary>
    Public Property Farbe As Integer
    Public Property Bemerkung As String
    ''' <summary>
    ''' Icon holds raw bytes and defaults to Nothing. The array is stored by reference, so changing
    ''' its contents changes the value this entity holds.
    ''' </summary>
    Public Property Icon As Byte()
    ''' <summary>
    ''' Storno is a Boolean that defaults to False on a new instance.
    ''' </summary>
    Public Property Storno As Boolean
    Public Property Gewerbeart As Integer

    ''' <summary>
    ''' Overridable lets Entity Framework's runtime proxies override these properties. When proxy
    ''' creation and lazy loading are enabled, they fetch related rows on first access. The setter
    ''' is public, so a caller can later replace the initial HashSet with another collection or with
    ''' Nothing.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen)
    ''' <summary>
    ''' This is the second collection of ADR_Beschäftigungen. It is a different property from the
    ''' one above, so each keeps its own contents.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen1 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Einsetzbarkeiten As ICollection(Of ADR_Einsetzbarkeiten)
    Public Overridable Property FST_Arbeitsplätze As ICollection(Of FST_Arbeitsplätze)
    Public Overridable Property FST_Benutzerrechte As ICollection(Of FST_Benutzerrechte)
    Public Overridable Property FST_DokumentArten As ICollection(Of FST_DokumentArten)
    Public Overridable Property FST_SchichtenZuordnungen As ICollection(Of FST_SchichtenZuordnungen)
    Public Overridable Property FST_SondertageZuordnungen As ICollection(Of FST_SondertageZuordnungen)
    Public Overridable Property FST_Tagesabschnitte As ICollection(Of FST_Tagesabschnitte)
    Public Overridable Property FST_TätigkeitenZuordnungen As ICollection(Of FST_TätigkeitenZuordnungen)
    Public Overridable Property FST_Vorschlagsgruppen As ICollection(Of FST_Vorschlagsgruppen)
    Public Overridable Property FST_ZeiträumeZuordnungen As ICollection(Of FST_ZeiträumeZuordnungen)
    Public Overridable Property FST_Zielschwellen As ICollection(Of FST_Zielschwellen)
    Public Overridable Property InfoItemSichtbarkeiten As ICollection(Of InfoItemSichtbarkeiten)
    Public Overridable Property Kompetenzanforderungen As ICollection(Of Kompetenzanforderungen)
    Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger)
    Public Overridable Property ReservierungsToDos As ICollection(Of ReservierungsToDos)
    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe)
    Public Overridable Property FragebogenZuordnungen As ICollection(Of FragebogenZuordnungen)
    Public Overridable Property RessourcenSichtbarkeiten As ICollection(Of RessourcenSichtbarkeiten)
    Public Overridable Property FST_InfotypenZuordnungen As ICollection(Of FST_InfotypenZuordnungen)
    Public Overridable Property FST_Projekte As ICollection(Of FST_Projekte)
    Public Overridable Property BerufZuordnungen As ICollection(Of BerufZuordnungen)
    Public Overridable Property Stellen As ICollection(Of Stellen)
    Public Overridable Property Ereignisse As ICollection(Of Ereignisse)
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property FST_Öffnungstage As ICollection(Of FST_Öffnungstage)
    Public Overridable Property FST_TeamsZuordnungen As ICollection(Of FST_TeamsZuordnungen)
    Public Overridable Property TaskSetSichtbarkeiten As ICollection(Of TaskSetSichtbarkeiten)
    Public Overridable Property Sprints As ICollection(Of Sprints)
    Public Overridable Property TaskVorlagen As ICollection(Of TaskVorlagen)
    Public Overridable Property Reservierungen As ICollection(Of Reservierungen)
    Public Overridable Property Geldkonten As ICollection(Of Geldkonten)
    Public Overridable Property BesondereTage As ICollection(Of BesondereTage)
    Public Overridable Property Planzahlen As ICollection(Of Planzahlen)
    Public Overridable Property TaskVorlagenSichtbarkeiten As ICollection(Of TaskVorlagenSichtbarkeiten)
    Public Overridable Property Kundensichtbarkeiten As ICollection(Of Kundensichtbarkeiten)
    ''' <summary>
    ''' The element type of this collection shares the property's name ADR.
    ''' </summary>
    Public Overridable Property ADR As ICollection(Of ADR)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos)
    Public Overridable Property Tageskompetenzanforderungen As ICollection(Of Tageskompetenzanforderungen)
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property BucketSets As ICollection(Of BucketSets)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists)
    Public Overridable Property FST_Abrechnungsmodelle_Standardzuweisungen As ICollection(Of FST_Abrechnungsmodelle_Standardzuweisungen)
    Public Overridable Property Urlaubssperrenzuweisungen As ICollection(Of Urlaubssperrenzuweisungen)
    Public Overridable Property FST_LohnartenVorgaben As ICollection(Of FST_LohnartenVorgaben)
    Public Overridable Property FST_Urlaubsvorgaben As ICollection(Of FST_Urlaubsvorgaben)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions)
    Public Overridable Property Budgets As ICollection(Of Budgets)
    Public Overridable Property Sichtbarkeiten As ICollection(Of Sichtbarkeiten)
    ''' <summary>
    ''' This is the last navigation property. Like the other 52, it starts non-empty only if
    ''' something adds to it after construction or a context loads related rows into it.
    ''' </summary>
    Public Overridable Property FST_Mitarbeiterrollen_Standardzuweisungen As ICollection(Of FST_Mitarbeiterrollen_Standardzuweisungen)

End Class
