''' <summary>
''' A category record that holds a key, display text, a short code, a sort position, a colour stored
''' as an integer, a cancel flag, a type number and a note. It also holds one collection for each
''' kind of record that links to it. Every collection starts as a new empty HashSet, so code can add
''' to a freshly created instance without checking for Nothing first. Adding the same element twice
''' leaves one copy, judged by the element type's own equality. The class itself runs no validation,
''' loading or saving; it only carries values that other code sets and reads.
''' </summary>
Public Class Kategorien
    ''' <summary>
    ''' The key is a value type, so it is never Nothing; it keeps whatever value it is given, and
    ''' nothing here generates or checks it.
    ''' </summary>
    Public Property KategorieUID As Guid
    ''' <summary>
    ''' The string properties default to Nothing and are never trimmed, length-checked or required
    ''' by this class.
    ''' </summary>
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    ''' <summary>
    ''' Sort position as a plain integer: the class does not keep it unique or contiguous, so two
    ''' categories may share a value and callers choose how to break ties.
    ''' </summary>
    Public Property SortId As Integer
    ''' <summary>
    ''' The colour is held as a single integer, and no range or format is enforced here.
    ''' </summary>
    Public Property Farbe As Integer
    ''' <summary>
    ''' Defaults to False. Setting it does not empty or hide any of the collections below, so code
    ''' that must skip cancelled categories has to test this flag itself.
    ''' </summary>
    Public Property Storno As Boolean
    ''' <summary>
    ''' An untyped integer with no allowed set of values checked here.
    ''' </summary>
    Public Property Typ As Integer
    Public Property Notiz As String

    ''' <summary>
    ''' Overridable lets a derived type replace these accessors. The inline initialisers run
    ''' whenever an instance is constructed, but a setter can still assign Nothing later, so code
    ''' that replaces a collection takes over that guarantee.
    ''' </summary>
    Public Overridable Property Zeiträume As ICollection(Of Zeiträume) = New HashSet(Of Zeiträume)
    Public Overridable Property Ressourcen As ICollection(Of Ressourcen) = New HashSet(Of Ressourcen)
    Public Overridable Property FST_Projekte As ICollection(Of FST_Projekte) = New HashSet(Of FST_Projekte)
    Public Overridable Property Berufe As ICollection(Of Berufe) = New HashSet(Of Berufe)
    Public Overridable Property Ausschreibungen As ICollection(Of Ausschreibungen) = New HashSet(Of Ausschreibungen)
    Public Overridable Property Beschreibungen As ICollection(Of Beschreibungen) = New HashSet(Of Beschreibungen)
    Public Overridable Property FST_Fächer As ICollection(Of FST_Fächer) = New HashSet(Of FST_Fächer)
    Public Overridable Property Fragebögen As ICollection(Of Fragebögen) = New HashSet(Of Fragebögen)
    Public Overridable Property Fragen As ICollection(Of Fragen) = New HashSet(Of Fragen)
    Public Overridable Property LebenslaufStationen As ICollection(Of LebenslaufStationen) = New HashSet(Of LebenslaufStationen)
    Public Overridable Property Termine As ICollection(Of Termine) = New HashSet(Of Termine)
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe) = New HashSet(Of Standardbedarfe)
    Public Overridable Property CockpitElemente As ICollection(Of CockpitElemente) = New HashSet(Of CockpitElemente)
    Public Overridable Property GLKonten As ICollection(Of GLKonten) = New HashSet(Of GLKonten)
    Public Overridable Property Konten As ICollection(Of Konten) = New HashSet(Of Konten)
    Public Overridable Property Notizen As ICollection(Of Notizen) = New HashSet(Of Notizen)
    Public Overridable Property Geldkonten As ICollection(Of Geldkonten) = New HashSet(Of Geldkonten)
    ''' <summary>
    ''' Planzahlen and Planzahlen1 hold the same element type but are separate sets. Adding an item
    ''' to one does not put it in the other, and code must pick the right one deliberately.
    ''' </summary>
    Public Overridable Property Planzahlen As ICollection(Of Planzahlen) = New HashSet(Of Planzahlen)
    Public Overridable Property Planzahlen1 As ICollection(Of Planzahlen) = New HashSet(Of Planzahlen)
    Public Overridable Property ADR_Aktendokumente As ICollection(Of ADR_Aktendokumente) = New HashSet(Of ADR_Aktendokumente)
    Public Overridable Property Kunden As ICollection(Of Kunden) = New HashSet(Of Kunden)
    Public Overridable Property Kundenaktionen As ICollection(Of Kundenaktionen) = New HashSet(Of Kundenaktionen)
    Public Overridable Property Kundenbetriebe As ICollection(Of Kundenbetriebe) = New HashSet(Of Kundenbetriebe)
    Public Overridable Property Kundenpartner As ICollection(Of Kundenpartner) = New HashSet(Of Kundenpartner)
    Public Overridable Property Notenarten As ICollection(Of Notenarten) = New HashSet(Of Notenarten)
    Public Overridable Property ProContras As ICollection(Of ProContras) = New HashSet(Of ProContras)
    Public Overridable Property Protokolle As ICollection(Of Protokolle) = New HashSet(Of Protokolle)
    Public Overridable Property ADR_SollzeitenAusnahmen As ICollection(Of ADR_SollzeitenAusnahmen) = New HashSet(Of ADR_SollzeitenAusnahmen)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte) = New HashSet(Of Kundenprojekte)
    Public Overridable Property SystemOrdner As ICollection(Of SystemOrdner) = New HashSet(Of SystemOrdner)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen) = New HashSet(Of Tageskompetenzvorlagen)
    Public Overridable Property Mails As ICollection(Of Mails) = New HashSet(Of Mails)
    Public Overridable Property Personen As ICollection(Of Personen) = New HashSet(Of Personen)
    Public Overridable Property Personenteilnahmen As ICollection(Of Personenteilnahmen) = New HashSet(Of Personenteilnahmen)
    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe) = New HashSet(Of FST_Betriebe)
    ''' <summary>
    ''' This is the only collection of this element type in the class. The name is used exactly as
    ''' declared.
    ''' </summary>
    Public Overridable Property FST_Mitarbeiterrollen1 As ICollection(Of FST_Mitarbeiterrollen) = New HashSet(Of FST_Mitarbeiterrollen)
    Public Overridable Property Autoanlagen As ICollection(Of Autoanlagen) = New HashSet(Of Autoanlagen)
    Public Overridable Property VorgangsSets As ICollection(Of VorgangsSets) = New HashSet(Of VorgangsSets)
    Public Overridable Property Vorgangsartikel As ICollection(Of Vorgangsartikel) = New HashSet(Of Vorgangsartikel)
    Public Overridable Property FST_Vertragsartikel As ICollection(Of FST_Vertragsartikel) = New HashSet(Of FST_Vertragsartikel)
    Public Overridable Property Anforderungen As ICollection(Of Anforderungen) = New HashSet(Of Anforderungen)
    Public Overridable Property TaskVersionInfo As ICollection(Of TaskVersionInfo) = New HashSet(Of TaskVersionInfo)
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe) = New HashSet(Of Sollbedarfe)
    Public Overridable Property SignaturStandards As ICollection(Of SignaturStandards) = New HashSet(Of SignaturStandards)
    Public Overridable Property Anhänge As ICollection(Of Anhänge) = New HashSet(Of Anhänge)
    Public Overridable Property SimpleListItems As ICollection(Of SimpleListItems) = New HashSet(Of SimpleListItems)
    Public Overridable Property GruppenKategorien As ICollection(Of GruppenKategorien) = New HashSet(Of GruppenKategorien)
    Public Overridable Property Urlaubssperren As ICollection(Of Urlaubssperren) = New HashSet(Of Urlaubssperren)
    ''' <summary>
    ''' FST_Abrechnungsmodelle1, further down, holds the same element type as a separate set, so the
    ''' two lists can differ.
    ''' </summary>
    Public Overridable Property FST_Abrechnungsmodelle As ICollection(Of FST_Abrechnungsmodelle) = New HashSet(Of FST_Abrechnungsmodelle)
    Public Overridable Property Sprints As ICollection(Of Sprints) = New HashSet(Of Sprints)
    Public Overridable Property Dienstfahrten As ICollection(Of Dienstfahrten) = New HashSet(Of Dienstfahrten)
    Public Overridable Property Events As ICollection(Of Events) = New HashSet(Of Events)
    Public Overridable Property Räume As ICollection(Of Räume) = New HashSet(Of Räume)
    Public Overridable Property FST_Lohnarten As ICollection(Of FST_Lohnarten) = New HashSet(Of FST_Lohnarten)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists) = New HashSet(Of SimpleLists)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions) = New HashSet(Of EventFunctions)
    Public Overridable Property ADR_Favoriten As ICollection(Of ADR_Favoriten) = New HashSet(Of ADR_Favoriten)
    Public Overridable Property LohnbestandteilStapelBestandteile As ICollection(Of LohnbestandteilStapelBestandteile) = New HashSet(Of LohnbestandteilStapelBestandteile)
    Public Overridable Property TaskGoals As ICollection(Of TaskGoals) = New HashSet(Of TaskGoals)
    Public Overridable Property Roadmaps As ICollection(Of Roadmaps) = New HashSet(Of Roadmaps)
    Public Overridable Property Epics As ICollection(Of Epics) = New HashSet(Of Epics)
    ''' <summary>
    ''' This is independent of FST_Abrechnungsmodelle above. Clearing or filling one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Overridable Property FST_Abrechnungsmodelle1 As ICollection(Of FST_Abrechnungsmodelle) = New HashSet(Of FST_Abrechnungsmodelle)
    Public Overridable Property KassenbuchMatchings As ICollection(Of KassenbuchMatchings) = New HashSet(Of KassenbuchMatchings)
    ''' <summary>
    ''' Like every collection before it, this starts empty per instance. Two Kategorien objects
    ''' therefore never share a set unless code assigns one to the other.
    ''' </summary>
    Public Overridable Property Lohnbestandteile As ICollection(Of Lohnbestandteile) = New HashSet(Of Lohnbestandteile)
End Class
