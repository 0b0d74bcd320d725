' Defines an Entity Framework entity for a group record: a few scalar columns and a long list of
' collection navigation properties through which related rows of many other entity types refer to
' a group. The constructor fills every collection with its own empty HashSet before any caller or
' the framework touches the instance, so related rows can be added to a freshly created group
' without null checks. The collections are Overridable so the framework can substitute runtime
' proxies that load a collection on first access when lazy loading is enabled. The class keeps no
' state beyond its properties and needs no call order beyond construction.
#Region "Imports"

Imports System.ComponentModel.DataAnnotations
Imports HumanResources.Common
Imports HumanResourcesEnums
Imports System.Data.Entity

#End Region

''' <summary>
''' Instances carry no logic of their own; everything the rest of the program sees is the property
''' list below plus the empty sets created in the constructor.
''' </summary>
Public Class Gruppen

    ''' <summary>
    ''' Each navigation property declared below gets a HashSet here, in the same order as the
    ''' declarations. A collection added to the property list but not initialized here stays Nothing
    ''' on a new instance, and calling Add on it throws NullReferenceException. Because each set is
    ''' a separate object, adding to one never changes another, even when two hold the same element
    ''' type.
    ''' </summary>
    Public Sub New()
        Me.Zeiträume = New HashSet(Of Zeiträume)()
        Me.Ressourcen = New HashSet(Of Ressourcen)()
        Me.FST_Projekte = New HashSet(Of FST_Projekte)()
        Me.Berufe = New HashSet(Of Berufe)()
        Me.Ausschreibungen = New HashSet(Of Ausschreibungen)()
        Me.Beschreibungen = New HashSet(Of Beschreibungen)()
        Me.FST_Fächer = New HashSet(Of FST_Fächer)()
        Me.Fragebögen = New HashSet(Of Fragebögen)()
        Me.Fragen = New HashSet(Of Fragen)()
        Me.LebenslaufStationen = New HashSet(Of LebenslaufStationen)()
        Me.Termine = New HashSet(Of Termine)()
        Me.Standardbedarfe = New HashSet(Of Standardbedarfe)()
        Me.CockpitElemente = New HashSet(Of CockpitElemente)()
        Me.GLKonten = New HashSet(Of GLKonten)()
        Me.Konten = New HashSet(Of Konten)()
        Me.Notizen = New HashSet(Of Notizen)()
        Me.Geldkonten = New HashSet(Of Geldkonten)()
        Me.Planzahlen = New HashSet(Of Planzahlen)()
        ' Planzahlen1 holds the same element type as Planzahlen but is a distinct set; an item
        ' added to one is not visible through the other, so callers must pick the collection for
        ' the relationship they mean.
        Me.Planzahlen1 = New HashSet(Of Planzahlen)()
        Me.ADR_Aktendokumente = New HashSet(Of ADR_Aktendokumente)()
        Me.Kunden = New HashSet(Of Kunden)()
        Me.Kundenaktionen = New HashSet(Of Kundenaktionen)()
        Me.Kundenbetriebe = New HashSet(Of Kundenbetriebe)()
        Me.Kundenpartner = New HashSet(Of Kundenpartner)()
        Me.Notenarten = New HashSet(Of Notenarten)()
        Me.ProContras = New HashSet(Of ProContras)()
        Me.ADR_SollzeitenAusnahmen = New HashSet(Of ADR_SollzeitenAusnahmen)()
        Me.Lizenzschlüssel = New HashSet(Of Lizenzschlüssel)()
        Me.Vorgangspositionen = New HashSet(Of Vorgangspositionen)()
        Me.Kundenprojekte = New HashSet(Of Kundenprojekte)()
        Me.SystemOrdner = New HashSet(Of SystemOrdner)()
        Me.Tageskompetenzvorlagen = New HashSet(Of Tageskompetenzvorlagen)()
        Me.Mails = New HashSet(Of Mails)()
        Me.Personen = New HashSet(Of Personen)()
        Me.Personenteilnahmen = New HashSet(Of Personenteilnahmen)()
        Me.FST_Mitarbeiterrollen1 = New HashSet(Of FST_Mitarbeiterrollen)()
        Me.Autoanlagen = New HashSet(Of Autoanlagen)()
        Me.Vorgänge = New HashSet(Of Vorgänge)()
        Me.VorgangsSets = New HashSet(Of VorgangsSets)()
        Me.Vorgangsartikel = New HashSet(Of Vorgangsartikel)()
        Me.FST_Vertragsartikel = New HashSet(Of FST_Vertragsartikel)()
        Me.Anforderungen = New HashSet(Of Anforderungen)()
        Me.Sollbedarfe = New HashSet(Of Sollbedarfe)()
        ' Konten1 and Konten are two separate sets of the same element type, kept apart just like
        ' the Planzahlen pair above.
        Me.Konten1 = New HashSet(Of Konten)()
        Me.Anhänge = New HashSet(Of Anhänge)()
        Me.SimpleListItems = New HashSet(Of SimpleListItems)()
        Me.GruppenKategorien = New HashSet(Of GruppenKategorien)()
        Me.Urlaubssperren = New HashSet(Of Urlaubssperren)()
        Me.FST_Abrechnungsmodelle = New HashSet(Of FST_Abrechnungsmodelle)()
        Me.Sprints = New HashSet(Of Sprints)()
        Me.Dienstfahrten = New HashSet(Of Dienstfahrten)()
        Me.Events = New HashSet(Of Events)()
        Me.Räume = New HashSet(Of Räume)()
        Me.FST_Lohnarten = New HashSet(Of FST_Lohnarten)()
        Me.SimpleLists = New HashSet(Of SimpleLists)()
        Me.EventFunctions = New HashSet(Of EventFunctions)()
        Me.LohnbestandteilStapelBestandteile = New HashSet(Of LohnbestandteilStapelBestandteile)()
        Me.TaskGoals = New HashSet(Of TaskGoals)()
        Me.Roadmaps = New HashSet(Of Roadmaps)()
        Me.Epics = New HashSet(Of Epics)()
        ' FST_Abrechnungsmodelle1 is a second, independent set next to FST_Abrechnungsmodelle;
        ' filling one leaves the other empty.
        Me.FST_Abrechnungsmodelle1 = New HashSet(Of FST_Abrechnungsmodelle)()
        Me.KassenbuchMatchings = New HashSet(Of KassenbuchMatchings)()
        Me.Lohnbestandteile = New HashSet(Of Lohnbestandteile)()
    End Sub

    ''' <summary>
    ''' Scalar columns start at their type defaults on a new instance: Nothing for the strings,
    ''' False for the Boolean flags and 0 for the integers. Code that reads Bezeichnung, Kürzel or
    ''' Notiz on a group it just created must set them first or handle Nothing.
    ''' </summary>
    Public Property GruppeUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    ''' <summary>
    ''' Two groups that both leave SortId at 0 compare equal on it, so their relative order is not
    ''' fixed by this value alone.
    ''' </summary>
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' Storno defaults to False, so a newly constructed group is not flagged until a caller sets
    ''' it.
    ''' </summary>
    Public Property Storno As Boolean
    Public Property Typ As Integer
    Public Property Notiz As String
    Public Property NurFuerDefinierteKategorien As Boolean

    ''' <summary>
    ''' Overridable lets Entity Framework subclass the entity at runtime. With lazy loading enabled,
    ''' the first read of a collection on a tracked group queries its rows. A collection declared
    ''' without Overridable is not lazily loaded, so on a group read from the context it stays at
    ''' the constructor's empty set unless it is loaded explicitly.
    ''' </summary>
    Public Overridable Property Zeiträume As ICollection(Of Zeiträume)
    Public Overridable Property Ressourcen As ICollection(Of Ressourcen)
    Public Overridable Property FST_Projekte As ICollection(Of FST_Projekte)
    Public Overridable Property Berufe As ICollection(Of Berufe)
    Public Overridable Property Ausschreibungen As ICollection(Of Ausschreibungen)
    Public Overridable Property Beschreibungen As ICollection(Of Beschreibungen)
    Public Overridable Property FST_Fächer As ICollection(Of FST_Fächer)
    Public Overridable Property Fragebögen As ICollection(Of Fragebögen)
    Public Overridable Property Fragen As ICollection(Of Fragen)
    Public Overridable Property LebenslaufStationen As ICollection(Of LebenslaufStationen)
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe)
    Public Overridable Property CockpitElemente As ICollection(Of CockpitElemente)
    Public Overridable Property GLKonten As ICollection(Of GLKonten)
    Public Overridable Property Konten As ICollection(Of Konten)
    Public Overridable Property Notizen As ICollection(Of Notizen)
    Public Overridable Property Geldkonten As ICollection(Of Geldkonten)
    Public Overridable Property Planzahlen As ICollection(Of Planzahlen)
    Public Overridable Property Planzahlen1 As ICollection(Of Planzahlen)
    Public Overridable Property ADR_Aktendokumente As ICollection(Of ADR_Aktendokumente)
    Public Overridable Property Kunden As ICollection(Of Kunden)
    Public Overridable Property Kundenaktionen As ICollection(Of Kundenaktionen)
    Public Overridable Property Kundenbetriebe As ICollection(Of Kundenbetriebe)
    Public Overridable Property Kundenpartner As ICollection(Of Kundenpartner)
    Public Overridable Property Notenarten As ICollection(Of Notenarten)
    Public Overridable Property ProContras As ICollection(Of ProContras)
    Public Overridable Property ADR_SollzeitenAusnahmen As ICollection(Of ADR_SollzeitenAusnahmen)
    Public Overridable Property Lizenzschlüssel As ICollection(Of Lizenzschlüssel)
    Public Overridable Property Vorgangspositionen As ICollection(Of Vorgangspositionen)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte)
    Public Overridable Property SystemOrdner As ICollection(Of SystemOrdner)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen)
    Public Overridable Property Mails As ICollection(Of Mails)
    Public Overridable Property Personen As ICollection(Of Personen)
    Public Overridable Property Personenteilnahmen As ICollection(Of Personenteilnahmen)
    ''' <summary>
    ''' FST_Mitarbeiterrollen1 has no unsuffixed partner in this class; it is the only collection
    ''' here with that element type.
    ''' </summary>
    Public Overridable Property FST_Mitarbeiterrollen1 As ICollection(Of FST_Mitarbeiterrollen)
    Public Overridable Property Autoanlagen As ICollection(Of Autoanlagen)
    Public Overridable Property Vorgänge As ICollection(Of Vorgänge)
    Public Overridable Property VorgangsSets As ICollection(Of VorgangsSets)
    Public Overridable Property Vorgangsartikel As ICollection(Of Vorgangsartikel)
    Public Overridable Property FST_Vertragsartikel As ICollection(Of FST_Vertragsartikel)
    Public Overridable Property Anforderungen As ICollection(Of Anforderungen)
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe)
    Public Overridable Property Konten1 As ICollection(Of Konten)
    Public Overridable Property Anhänge As ICollection(Of Anhänge)
    Public Overridable Property SimpleListItems As ICollection(Of SimpleListItems)
    Public Overridable Property GruppenKategorien As ICollection(Of GruppenKategorien)
    Public Overridable Property Urlaubssperren As ICollection(Of Urlaubssperren)
    Public Overridable Property FST_Abrechnungsmodelle As ICollection(Of FST_Abrechnungsmodelle)
    Public Overridable Property Sprints As ICollection(Of Sprints)
    Public Overridable Property Dienstfahrten As ICollection(Of Dienstfahrten)
    Public Overridable Property Events As ICollection(Of Events)
    Public Overridable Property Räume As ICollection(Of Räume)
    Public Overridable Property FST_Lohnarten As ICollection(Of FST_Lohnarten)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions)
    Public Overridable Property LohnbestandteilStapelBestandteile As ICollection(Of LohnbestandteilStapelBestandteile)
    Public Overridable Property TaskGoals As ICollection(Of TaskGoals)
    Public Overridable Property Roadmaps As ICollection(Of Roadmaps)
    Public Overridable Property Epics As ICollection(Of Epics)
    Public Overridable Property FST_Abrechnungsmodelle1 As ICollection(Of FST_Abrechnungsmodelle)
    Public Overridable Property KassenbuchMatchings As ICollection(Of KassenbuchMatchings)
    ''' <summary>
    ''' Lohnbestandteile ends the list, matching the last HashSet line in the constructor. A new
    ''' collection needs both a declaration here and an initializer there.
    ''' </summary>
    Public Overridable Property Lohnbestandteile As ICollection(Of Lohnbestandteile)

End Class
