' Entity classes map to database tables through data annotations, covering public holidays, their
' assignment to individual Betriebe, and company master data. A holiday row in FST_Feiertage
' refers to its country through LandID and owns a set of FST_FeiertageZuordnungen rows. Each of
' those rows links the holiday to one Betrieb through the holiday's FeiertagUID. FST_Firmen holds
' the company header data, the vacation calculation settings, and navigation collections to rows
' belonging to the company.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' One public holiday on a given date. It keeps two separate surcharge percentages, one statutory
''' and one set by the organisation, as independent values rather than a combined figure.
''' </summary>
<Table("FST_Feiertage")>
Public Class FST_Feiertage
    <Key>
    Public Property FeiertagUID As Guid

    'Merkmale
    Public Property Datum As Date
    Public Property Bezeichnung As String
    Public Property Farbe As Int32

    Public Property ZuschlagProzentGesetzlich As Double
    Public Property ZuschlagProzentOrganisation As Double

    Public Property LandID As Int32

    ''' <summary>
    ''' Both times are nullable, so a holiday can be stored without any time window. Nothing here
    ''' checks that Startzeit lies before Endzeit.
    ''' </summary>
    Public Property Startzeit As Nullable(Of TimeSpan)
    Public Property Endzeit As Nullable(Of TimeSpan)

    Public Property Abrechnungstyp As Int32


    ''' <summary>
    ''' The attribute names LandID as the scalar property holding the key of the related Länder row,
    ''' so renaming either one requires updating this attribute.
    ''' </summary>
    <ForeignKey("LandID")>
    Public Overridable Property Länder As Länder

    'Betrifft alle Betriebe einer Organisation (oder einzelne Betriebe)
    Public Overridable Property FST_FeiertageZuordnungen As ICollection(Of FST_FeiertageZuordnungen) = New HashSet(Of FST_FeiertageZuordnungen)
End Class

''' <summary>
''' Join row between a holiday and a Betrieb, carrying its own Aktiv flag for each pair.
''' </summary>
<Table("FST_FeiertageZuordnungen")>
Public Class FST_FeiertageZuordnungen

    ''' <summary>
    ''' The composite key is ordered FeiertagUID first and BetriebUID second, so a given holiday can
    ''' be assigned to a given Betrieb at most once.
    ''' </summary>
    <Key, Column(Order:=0)>
    Public Property FeiertagUID As Guid

    <Key, Column(Order:=1)>
    Public Property BetriebUID As Guid

    Public Property Aktiv As Boolean


    ''' <summary>
    ''' Each key column also serves as a foreign key: BetriebUID points to FST_Betriebe and
    ''' FeiertagUID points to FST_Feiertage.
    ''' </summary>
    <ForeignKey("BetriebUID")>
    Public Overridable Property FST_Betriebe As FST_Betriebe

    <ForeignKey("FeiertagUID")>
    Public Overridable Property FST_Feiertage As FST_Feiertage
End Class


''' <summary>
''' Company master record keyed by FirmaUID, with OrganisationUID tying the company to its
''' organisation.
''' </summary>
<Table("FST_Firmen")>
Public Class FST_Firmen
    'Table FST_Firmen
    <Key> 'Firmenkopfdaten
    Public Property FirmaUID As Guid
    Public Property OrganisationUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Firma As String
    Public Property Zusatz As String
    Public Property Straße As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Bundesland As Int32
    Public Property SortId As Int32
    Public Property Farbe As Int32
    Public Property Web As String
    Public Property Email As String
    Public Property Betriebsnummer As String
    Public Property Steuernummer As String
    Public Property Beraternummer As String
    Public Property Mandantennummer As String
    Public Property Kostenträgernummer As String
    Public Property Lohnmanager As String
    Public Property Storno As Boolean
    Public Property UrlaubsbasisWochentageAnzahl As Int32  'Anzahl Arbeitstage pro Woche, die der Berechnung zu Grunde liegen
    Public Property UrlaubsbasisUrlaubstageJahr As Int32  'Anzahl Urlaubstage pro Jahr, die bei gegebener Wochentagsanzahl verrechnet werden
    Public Property ZusätzlicheUrlaubstageGdBGrad As Int32 'Zusätzliche Urlaubstage Grad höher 
    Public Property ZusätzlicheUrlaubstageGdBAnzahl As Single 'Zusätzliche Urlaubstage Anzahl (Nachkommastellen bedeuten einen entsprechenden Zuschlag in Stunden)
    ''' <summary>
    ''' Each age threshold pairs with the Anzahl property that follows it. For example,
    ''' ZusätzlicheUrlaubstageAbAlter1 = 50 with ZusätzlicheUrlaubstageAbAlter1Anzahl = 1.5 stores
    ''' one and a half additional days for that threshold.
    ''' </summary>
    Public Property ZusätzlicheUrlaubstageAbAlter1 As Int32
    Public Property ZusätzlicheUrlaubstageAbAlter1Anzahl As Single
    Public Property ZusätzlicheUrlaubstageAbAlter2 As Int32
    Public Property ZusätzlicheUrlaubstageAbAlter2Anzahl As Single
    Public Property Urlaubstyp As Int32

    'Navigation properties
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    Public Overridable Property Bundesländer As Bundesländer
    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe) = New HashSet(Of FST_Betriebe)
    Public Overridable Property FST_Fehlgründe As ICollection(Of FST_Fehlgründe) = New HashSet(Of FST_Fehlgründe)
    Public Overridable Property FST_Organisationen As FST_Organisationen
    Public Overridable Property FragebogenZuordnungen As ICollection(Of FragebogenZuordnungen) = New HashSet(Of FragebogenZuordnungen)
    Public Overridable Property BerufZuordnungen As ICollection(Of BerufZuordnungen) = New HashSet(Of BerufZuordnungen)
    Public Overridable Property Stellen As ICollection(Of Stellen) = New HashSet(Of Stellen)
    Public Overridable Property Ereignisse As ICollection(Of Ereignisse) = New HashSet(Of Ereignisse)
    Public Overridable Property Termine As ICollection(Of Termine) = New HashSet(Of Termine)
    Public Overridable Property FST_TeamsZuordnungen As ICollection(Of FST_TeamsZuordnungen) = New HashSet(Of FST_TeamsZuordnungen)
    Public Overridable Property BesondereTage As ICollection(Of BesondereTage) = New HashSet(Of BesondereTage)
    Public Overridable Property ADR As ICollection(Of ADR) = New HashSet(Of ADR)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen) = New HashSet(Of Tageskompetenzvorlagen)
    Public Overridable Property Konten As ICollection(Of Konten) = New HashSet(Of Konten)
    Public Overridable Property Urlaubssperrenzuweisungen As ICollection(Of Urlaubssperrenzuweisungen) = New HashSet(Of Urlaubssperrenzuweisungen)
    Public Overridable Property Abrechnungsläufe As ICollection(Of Abrechnungsläufe) = New HashSet(Of Abrechnungsläufe)
    Public Overridable Property FST_LohnartenVorgaben As ICollection(Of FST_LohnartenVorgaben) = New HashSet(Of FST_LohnartenVorgaben)
    Public Overridable Property FST_Urlaubsvorgaben As ICollection(Of FST_Urlaubsvorgaben) = New HashSet(Of FST_Urlaubsvorgaben)
    Public Overridable Property FST_Mitarbeiterrollen_Standardzuweisungen As ICollection(Of FST_Mitarbeiterrollen_Standardzuweisungen) = New HashSet(Of FST_Mitarbeiterrollen_Standardzuweisungen)
    Public Overridable Property FST_Abrechnungsmodelle_Standardzuweisungen As ICollection(Of FST_Abrechnungsmodelle_Standardzuweisungen) = New HashSet(Of FST_Abrechnungsmodelle_Standardzuweisungen)

End Class
