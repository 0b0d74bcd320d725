' Holds one record's scalar values and its links to related records as a partial class, so other
' partial declarations can add members to the same type. Every member is an auto-property with no
' validation, so any value a caller assigns is stored unchanged. Scalar values such as Guid,
' Integer, Boolean and TimeSpan start at their type defaults, while strings, byte arrays and
' single references start as Nothing. Each collection property is created as an empty HashSet when
' the object is built, so a fresh instance can be iterated or added to without a null check.
' Nothing in the class keeps key values and object references in step.
Partial Public Class FST_Betriebe
    ''' <summary>
    ''' A Guid cannot be Nothing, so an unset value here is Guid.Empty, and nothing in this class
    ''' creates a new one.
    ''' </summary>
    Public Property BetriebUID As System.Guid
    ''' <summary>
    ''' FirmaUID and the FST_Firmen reference are set on their own, so changing one leaves the other
    ''' untouched.
    ''' </summary>
    Public Property FirmaUID As System.Guid
    ''' <summary>
    ''' Text properties start as Nothing rather than an empty string, so callers that read them must
    ''' allow for Nothing.
    ''' </summary>
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Straße As String
    Public Property PLZ As String
    Public Property Ort As String
    ''' <summary>
    ''' Bundesland is a plain Integer that starts at 0 with no range check, and the Bundesländer
    ''' reference further down is set separately.
    ''' </summary>
    Public Property Bundesland As Integer
    Public Property SortId As Integer
    ''' <summary>
    ''' Farbe and SortId are stored exactly as assigned, including negative numbers.
    ''' </summary>
    Public Property Farbe As Integer
    ''' <summary>
    ''' RegionUID is a non-nullable Guid, so there is no way to mark it as absent other than
    ''' Guid.Empty, unlike the Nullable keys below.
    ''' </summary>
    Public Property RegionUID As System.Guid
    Public Property Ansprechpartner As String
    Public Property Telefon As String
    Public Property Fax As String
    Public Property Web As String
    Public Property Email As String
    Public Property Kostenträgernummer As String
    Public Property WetterGeoId As String
    ''' <summary>
    ''' Nullable(Of Guid) can be Nothing, so test HasValue before reading Value, or reading it
    ''' throws InvalidOperationException.
    ''' </summary>
    Public Property Personalnummerkreis As Nullable(Of System.Guid)
    Public Property PersonalWeb As String
    Public Property FacebookAccountEmail As String
    ''' <summary>
    ''' Both Facebook account values are ordinary strings with no processing in this class.
    ''' </summary>
    Public Property FacebookAccountPasswort As String
    Public Property Bemerkung As String
    ''' <summary>
    ''' Seven separate Boolean flags start as False on a new instance, and the class does not
    ''' require any of them to be True.
    ''' </summary>
    Public Property Montag As Boolean
    Public Property Dienstag As Boolean
    Public Property Mittwoch As Boolean
    Public Property Donnerstag As Boolean
    Public Property Freitag As Boolean
    Public Property Samstag As Boolean
    Public Property Sonntag As Boolean
    ''' <summary>
    ''' Tageswechsel starts at TimeSpan.Zero and accepts any TimeSpan, including negative values and
    ''' spans over one day.
    ''' </summary>
    Public Property Tageswechsel As System.TimeSpan
    ''' <summary>
    ''' Icon, Logo and Header return the stored array itself, so changing its elements changes the
    ''' object's data without calling the setter.
    ''' </summary>
    Public Property Icon As Byte()
    Public Property Logo As Byte()
    Public Property Header As Byte()
    ''' <summary>
    ''' Storno starts as False, so a new instance is not flagged until a caller sets it.
    ''' </summary>
    Public Property Storno As Boolean
    ''' <summary>
    ''' Land is nullable and can be Nothing, while Bundesland above is a non-nullable Integer that
    ''' always holds a number.
    ''' </summary>
    Public Property Land As Nullable(Of Integer)
    ''' <summary>
    ''' BrancheUID and KategorieUID may be Nothing independently of the Branchen and Kategorien
    ''' references near the end.
    ''' </summary>
    Public Property BrancheUID As Nullable(Of System.Guid)
    Public Property KategorieUID As Nullable(Of System.Guid)
    ''' <summary>
    ''' TageswechselTyp is an Integer with no limit on its values, and the class does not link it to
    ''' Tageswechsel.
    ''' </summary>
    Public Property TageswechselTyp As Integer

    ''' <summary>
    ''' Overridable lets a derived type override the getter and setter, and the HashSet initializer
    ''' gives each new instance its own empty set; adding an item already present leaves the count
    ''' unchanged, by the element type's equality.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    ''' <summary>
    ''' A second collection of the same element type, backed by its own HashSet, so adding an item
    ''' to one does not add it to the other.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen1 As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Einsetzbarkeiten As ICollection(Of ADR_Einsetzbarkeiten) = New HashSet(Of ADR_Einsetzbarkeiten)
    ''' <summary>
    ''' Single reference properties have no initializer and are Nothing until assigned.
    ''' </summary>
    Public Overridable Property Bundesländer As Bundesländer
    Public Overridable Property FST_Arbeitsplätze As ICollection(Of FST_Arbeitsplätze) = New HashSet(Of FST_Arbeitsplätze)
    Public Overridable Property FST_BedienerZuordnungen As ICollection(Of FST_BedienerZuordnungen) = New HashSet(Of FST_BedienerZuordnungen)
    Public Overridable Property FST_Benutzerrechte As ICollection(Of FST_Benutzerrechte) = New HashSet(Of FST_Benutzerrechte)
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Regionen As FST_Regionen
    Public Overridable Property FST_DokumentArten As ICollection(Of FST_DokumentArten) = New HashSet(Of FST_DokumentArten)
    Public Overridable Property FST_FeiertageZuordnungen As ICollection(Of FST_FeiertageZuordnungen) = New HashSet(Of FST_FeiertageZuordnungen)
    Public Overridable Property FST_Räume As ICollection(Of FST_Räume) = New HashSet(Of FST_Räume)
    Public Overridable Property FST_SchichtenZuordnungen As ICollection(Of FST_SchichtenZuordnungen) = New HashSet(Of FST_SchichtenZuordnungen)
    Public Overridable Property FST_SondertageZuordnungen As ICollection(Of FST_SondertageZuordnungen) = New HashSet(Of FST_SondertageZuordnungen)
    Public Overridable Property FST_Tagesabschnitte As ICollection(Of FST_Tagesabschnitte) = New HashSet(Of FST_Tagesabschnitte)
    Public Overridable Property FST_TätigkeitenZuordnungen As ICollection(Of FST_TätigkeitenZuordnungen) = New HashSet(Of FST_TätigkeitenZuordnungen)
    Public Overridable Property FST_Teams As ICollection(Of FST_Teams) = New HashSet(Of FST_Teams)
    Public Overridable Property FST_Umsatzbestände As ICollection(Of FST_Umsatzbestände) = New HashSet(Of FST_Umsatzbestände)
    Public Overridable Property FST_Vorschlagsgruppen As ICollection(Of FST_Vorschlagsgruppen) = New HashSet(Of FST_Vorschlagsgruppen)
    Public Overridable Property FST_ZeiträumeZuordnungen As ICollection(Of FST_ZeiträumeZuordnungen) = New HashSet(Of FST_ZeiträumeZuordnungen)
    Public Overridable Property FST_Zielschwellen As ICollection(Of FST_Zielschwellen) = New HashSet(Of FST_Zielschwellen)
    Public Overridable Property InfoItemSichtbarkeiten As ICollection(Of InfoItemSichtbarkeiten) = New HashSet(Of InfoItemSichtbarkeiten)
    Public Overridable Property Kompetenzanforderungen As ICollection(Of Kompetenzanforderungen) = New HashSet(Of Kompetenzanforderungen)
    Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger) = New HashSet(Of Nachrichtenempfänger)
    Public Overridable Property FST_Abteilungen As ICollection(Of FST_Abteilungen) = New HashSet(Of FST_Abteilungen)
    Public Overridable Property FST_Happenings As ICollection(Of FST_Happenings) = New HashSet(Of FST_Happenings)
    Public Overridable Property FST_Kostenstellen As ICollection(Of FST_Kostenstellen) = New HashSet(Of FST_Kostenstellen)
    Public Overridable Property FST_Wunschbuchtypen As ICollection(Of FST_Wunschbuchtypen) = New HashSet(Of FST_Wunschbuchtypen)
    Public Overridable Property ZeitraumUmsätzeMatching As ICollection(Of ZeitraumUmsätzeMatching) = New HashSet(Of ZeitraumUmsätzeMatching)
    Public Overridable Property FragebogenZuordnungen As ICollection(Of FragebogenZuordnungen) = New HashSet(Of FragebogenZuordnungen)
    Public Overridable Property Ressourcen As ICollection(Of Ressourcen) = New HashSet(Of Ressourcen)
    Public Overridable Property RessourcenPläne As ICollection(Of RessourcenPläne) = New HashSet(Of RessourcenPläne)
    Public Overridable Property RessourcenSichtbarkeiten As ICollection(Of RessourcenSichtbarkeiten) = New HashSet(Of RessourcenSichtbarkeiten)
    Public Overridable Property FST_InfotypenZuordnungen As ICollection(Of FST_InfotypenZuordnungen) = New HashSet(Of FST_InfotypenZuordnungen)
    Public Overridable Property FST_Projekte As ICollection(Of FST_Projekte) = New HashSet(Of FST_Projekte)
    Public Overridable Property BerufZuordnungen As ICollection(Of BerufZuordnungen) = New HashSet(Of BerufZuordnungen)
    Public Overridable Property Stellen As ICollection(Of Stellen) = New HashSet(Of Stellen)
    Public Overridable Property Ereignisse As ICollection(Of Ereignisse) = New HashSet(Of Ereignisse)
    Public Overridable Property Termine As ICollection(Of Termine) = New HashSet(Of Termine)
    Public Overridable Property FST_Öffnungstage As ICollection(Of FST_Öffnungstage) = New HashSet(Of FST_Öffnungstage)
    Public Overridable Property FST_TeamsZuordnungen As ICollection(Of FST_TeamsZuordnungen) = New HashSet(Of FST_TeamsZuordnungen)
    Public Overridable Property TaskSetSichtbarkeiten As ICollection(Of TaskSetSichtbarkeiten) = New HashSet(Of TaskSetSichtbarkeiten)
    Public Overridable Property Sprints As ICollection(Of Sprints) = New HashSet(Of Sprints)
    Public Overridable Property ADR_Arbeitswege As ICollection(Of ADR_Arbeitswege) = New HashSet(Of ADR_Arbeitswege)
    Public Overridable Property TaskVorlagen As ICollection(Of TaskVorlagen) = New HashSet(Of TaskVorlagen)
    Public Overridable Property Reservierungen As ICollection(Of Reservierungen) = New HashSet(Of Reservierungen)
    Public Overridable Property Geldkonten As ICollection(Of Geldkonten) = New HashSet(Of Geldkonten)
    Public Overridable Property BesondereTage As ICollection(Of BesondereTage) = New HashSet(Of BesondereTage)
    Public Overridable Property Planzahlen As ICollection(Of Planzahlen) = New HashSet(Of Planzahlen)
    Public Overridable Property TaskVorlagenSichtbarkeiten As ICollection(Of TaskVorlagenSichtbarkeiten) = New HashSet(Of TaskVorlagenSichtbarkeiten)
    Public Overridable Property Kundensichtbarkeiten As ICollection(Of Kundensichtbarkeiten) = New HashSet(Of Kundensichtbarkeiten)
    ''' <summary>
    ''' The ADR collection follows the same pattern: non-Nothing at construction, but a caller may
    ''' replace it with Nothing through the public setter.
    ''' </summary>
    Public Overridable Property ADR As ICollection(Of ADR) = New HashSet(Of ADR)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen) = New HashSet(Of Tageskompetenzvorlagen)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos) = New HashSet(Of Versandinfos)
    Public Overridable Property Tageskompetenzanforderungen As ICollection(Of Tageskompetenzanforderungen) = New HashSet(Of Tageskompetenzanforderungen)
    ''' <summary>
    ''' Branchen and Kategorien start as Nothing even when BrancheUID or KategorieUID has a value.
    ''' </summary>
    Public Overridable Property Branchen As Branchen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe) = New HashSet(Of Sollbedarfe)
    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)
    Public Overridable Property BucketSets As ICollection(Of BucketSets) = New HashSet(Of BucketSets)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists) = New HashSet(Of SimpleLists)
    Public Overridable Property FST_Abrechnungsmodelle_Standardzuweisungen As ICollection(Of FST_Abrechnungsmodelle_Standardzuweisungen) = New HashSet(Of FST_Abrechnungsmodelle_Standardzuweisungen)
    Public Overridable Property Urlaubssperrenzuweisungen As ICollection(Of Urlaubssperrenzuweisungen) = New HashSet(Of Urlaubssperrenzuweisungen)
    Public Overridable Property Events As ICollection(Of Events) = New HashSet(Of Events)
    Public Overridable Property Räume As ICollection(Of Räume) = New HashSet(Of Räume)
    Public Overridable Property FST_LohnartenVorgaben As ICollection(Of FST_LohnartenVorgaben) = New HashSet(Of FST_LohnartenVorgaben)
    Public Overridable Property FST_Urlaubsvorgaben As ICollection(Of FST_Urlaubsvorgaben) = New HashSet(Of FST_Urlaubsvorgaben)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions) = New HashSet(Of EventFunctions)
    Public Overridable Property Budgets As ICollection(Of Budgets) = New HashSet(Of Budgets)
    Public Overridable Property Sichtbarkeiten As ICollection(Of Sichtbarkeiten) = New HashSet(Of Sichtbarkeiten)
    Public Overridable Property FST_Mitarbeiterrollen_Standardzuweisungen As ICollection(Of FST_Mitarbeiterrollen_Standardzuweisungen) = New HashSet(Of FST_Mitarbeiterrollen_Standardzuweisungen)
    ''' <summary>
    ''' Like every collection property in the class, it starts empty and is never filled by the
    ''' class itself.
    ''' </summary>
    Public Overridable Property FST_Tätigkeitspreise As ICollection(Of FST_Tätigkeitspreise) = New HashSet(Of FST_Tätigkeitspreise)

End Class
