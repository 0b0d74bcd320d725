''' <summary>
''' Customer record that holds scalar fields for contact, address, accounting and classification
''' data, plus navigation properties that link it to many related record types. The constructor
''' gives every collection navigation property its own empty HashSet, so callers can add related
''' items straight away without null checks, while single-valued references start out as Nothing.
''' GetName builds a display string from these fields, preferring Bezeichnung over the person name.
''' </summary>
Public Class Kunden

    ''' <summary>
    ''' Only the collection properties are set here; the single references such as Gruppen or
    ''' Branchen stay Nothing. Without these assignments, calling Add on a collection of a freshly
    ''' built instance would throw a NullReferenceException. Because each set is a HashSet, adding
    ''' an item already present is ignored, as judged by the element type's equality.
    ''' </summary>
    Sub New()
        Reservierungen = New HashSet(Of Reservierungen)()
        Ansprechpartner = New HashSet(Of Ansprechpartner)()
        KundenTeilnahmen = New HashSet(Of KundenTeilnahmen)()
        KundenKontaktaufnahmen = New HashSet(Of KundenKontaktaufnahmen)()
        TaskKunden = New HashSet(Of TaskKunden)()
        SyncMasters = New HashSet(Of SyncMasters)()
        SystemInfos = New HashSet(Of SystemInfo)()
        Kundenbetriebe = New HashSet(Of Kundenbetriebe)()
        Kundenfirmen = New HashSet(Of Kundenfirmen)()
        Kundenpartner = New HashSet(Of Kundenpartner)()
        ' Kundenpartner1 is a second, independent set of the same element type as Kundenpartner,
        ' so both need their own initialisation.
        Kundenpartner1 = New HashSet(Of Kundenpartner)()
        Termine = New HashSet(Of Termine)()
        Lizenzschlüssel = New HashSet(Of Lizenzschlüssel)()
        Kundenprojekte = New HashSet(Of Kundenprojekte)()
        Kundensichtbarkeiten = New HashSet(Of Kundensichtbarkeiten)()
        Versandinfos = New HashSet(Of Versandinfos)()
        Personenteilnahmen = New HashSet(Of Personenteilnahmen)()
        Seriennummern = New HashSet(Of Seriennummern)()
        Locations = New HashSet(Of Locations)()
        Buchungen = New HashSet(Of Buchungen)()
        Vorgänge = New HashSet(Of Vorgänge)()
        VorgangsSets = New HashSet(Of VorgangsSets)()
        Verträge = New HashSet(Of Verträge)()
        Tasks = New HashSet(Of Tasks)()
        SimpleLists = New HashSet(Of SimpleLists)()
        Events = New HashSet(Of Events)()
        Raumreservierungen = New HashSet(Of Raumreservierungen)()
        SimpleListItems = New HashSet(Of SimpleListItems)()
        Buchungen1 = New HashSet(Of Buchungen)()
        FST_Tätigkeitspreise = New HashSet(Of FST_Tätigkeitspreise)()
        Aufgabenmappen = New HashSet(Of Aufgabenmappen)()
        Roadmaps = New HashSet(Of Roadmaps)()
    End Sub

    ''' <summary>
    ''' GetName returns Bezeichnung unchanged, surrounding spaces included, when it has any
    ''' non-whitespace character. Otherwise it formats "Name, Vorname". For example, Bezeichnung "
    ''' ", Name "Muster" and Vorname "Anna" give "Muster, Anna". If Name and Vorname are both
    ''' Nothing, String.Format writes them as empty, so the result is ", ".
    ''' </summary>
    Public Function GetName() As String
        Return If(Not String.IsNullOrWhiteSpace(Bezeichnung), Bezeichnung, String.Format("{0}, {1}", Name, Vorname))
    End Function

    Public Property KundeUID As Guid
    ''' <summary>
    ''' The nullable Guid fields are optional links, and Nothing means no link is set. KundeUID, by
    ''' contrast, is a non-nullable Guid.
    ''' </summary>
    Public Property KundengruppeUID As Guid?
    Public Property KundenherkunftUID As Guid?
    Public Property Kundennummer As Integer
    Public Property Name As String
    Public Property Vorname As String
    Public Property Strasse As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Telefon1 As String
    Public Property Fax As String
    Public Property Mobil As String
    Public Property Email As String
    ''' <summary>
    ''' Geburtstag and ErfasstAm are nullable, so an unknown date is Nothing rather than a default
    ''' date.
    ''' </summary>
    Public Property Geburtstag As Date?
    Public Property Rabatt As Decimal
    Public Property Notiz As String
    ''' <summary>
    ''' Storniert defaults to False on a new instance, as do the Integer fields, which default to 0.
    ''' </summary>
    Public Property Storniert As Boolean
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Suchname As String
    Public Property VIPLevel As Integer
    Public Property Firma As String
    Public Property Zusatz1 As String
    Public Property Zusatz2 As String
    Public Property Debitor As Integer
    Public Property Kreditor As Integer
    Public Property UmsatzsteuerId As String
    Public Property ErfasstAm As DateTime?
    Public Property Typ As Integer
    Public Property KategorieUID As Guid?
    Public Property ErfasserUID As Guid?
    Public Property StatusUID As Guid?
    Public Property BrancheUID As Guid?
    Public Property Werbestatus As Guid?
    Public Property DokumenteOrdner As String
    Public Property DokumentePräfix As String
    Public Property DokumenteSuffix As String

    ''' <summary>
    ''' Single-valued navigation references start as Nothing, because the constructor does not fill
    ''' them. Overridable lets a derived type supply its own implementation.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    ''' <summary>
    ''' The collection properties have public setters, so assigning Nothing after construction
    ''' brings back the null case that the constructor avoids.
    ''' </summary>
    Public Overridable Property Reservierungen As ICollection(Of Reservierungen)
    Public Overridable Property Kundenherkünfte As Kundenherkünfte
    Public Overridable Property KundenSMSInfo As KundenSMSInfo
    Public Overridable Property Ansprechpartner As ICollection(Of Ansprechpartner)
    Public Overridable Property Branchen As Branchen
    Public Overridable Property KundenTeilnahmen As ICollection(Of KundenTeilnahmen)
    Public Overridable Property KundenKontaktaufnahmen As ICollection(Of KundenKontaktaufnahmen)
    Public Overridable Property TaskKunden As ICollection(Of TaskKunden)
    Public Overridable Property SyncMasters As ICollection(Of SyncMasters)
    Public Overridable Property SystemInfos As ICollection(Of SystemInfo)
    Public Overridable Property Kundenbetriebe As ICollection(Of Kundenbetriebe)
    Public Overridable Property Kundenfirmen As ICollection(Of Kundenfirmen)
    Public Overridable Property Kundenpartner As ICollection(Of Kundenpartner)
    Public Overridable Property Kundenpartner1 As ICollection(Of Kundenpartner)
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property Lizenzschlüssel As ICollection(Of Lizenzschlüssel)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte)
    Public Overridable Property Kundensichtbarkeiten As ICollection(Of Kundensichtbarkeiten)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos)
    Public Overridable Property Personenteilnahmen As ICollection(Of Personenteilnahmen)
    Public Overridable Property Seriennummern As ICollection(Of Seriennummern)
    ''' <summary>
    ''' Statuswerte and Statuswerte1 are two separate references of the same type and can point to
    ''' different records.
    ''' </summary>
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Statuswerte1 As Statuswerte
    Public Overridable Property Locations As ICollection(Of Locations)
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
    Public Overridable Property Vorgänge As ICollection(Of Vorgänge)
    Public Overridable Property VorgangsSets As ICollection(Of VorgangsSets)
    Public Overridable Property Verträge As ICollection(Of Verträge)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists)
    Public Overridable Property Events As ICollection(Of Events)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen)
    Public Overridable Property SimpleListItems As ICollection(Of SimpleListItems)
    ''' <summary>
    ''' Buchungen1 is a second collection of Buchungen, kept apart from Buchungen and given its own
    ''' empty set in the constructor.
    ''' </summary>
    Public Overridable Property Buchungen1 As ICollection(Of Buchungen)
    Public Overridable Property FST_Tätigkeitspreise As ICollection(Of FST_Tätigkeitspreise)
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen)
    Public Overridable Property Roadmaps As ICollection(Of Roadmaps)

End Class
