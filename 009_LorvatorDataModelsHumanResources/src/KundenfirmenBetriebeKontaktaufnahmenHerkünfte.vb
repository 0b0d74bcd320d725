' Plain data classes describe a customer's companies, sites, contact records and origins, each
' keyed by a Guid and linked to the others through matching Guid properties and navigation
' properties. A Kundenbetriebe record points to its company through FirmaUID and the Kundenfirmen
' reference, while Kundenfirmen lists its sites in its Kundenbetriebe collection. Navigation
' properties are Overridable, so a derived type can supply them. Every collection starts as an
' empty HashSet, whereas single references start as Nothing until assigned.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations


Public Class Kundenfirmen
    Public Property FirmaUID As Guid
    Public Property KundeUID As Guid
    Public Property Bezeichnung As String
    Public Property Unternehmensform As Int32
    Public Property Vorstand As String
    Public Property Strasse As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Steuernummer As String
    Public Property UmsatzsteuerIdentnummer As String
    Public Property RegisterGericht As String
    Public Property RegisterNr As String
    Public Property GültigAb As Date
    ''' <summary>
    ''' Unlike GültigAb, which always holds a Date (#1/1/0001# when never set), the end of validity
    ''' may be Nothing.
    ''' </summary>
    Public Property GültigBis As Nullable(Of Date)
    Public Property DebitorNummer As Int32
    Public Property KreditorNummer As Int32
    Public Property Notiz As String
    Public Property SortId As Int32
    Public Property Firma As String
    Public Overridable Property Kunden As Kunden
    ''' <summary>
    ''' HashSet compares these objects by reference because Kundenbetriebe does not override Equals:
    ''' adding the same instance twice keeps one entry, but two separate objects with equal
    ''' BetriebUID are both kept.
    ''' </summary>
    Public Overridable Property Kundenbetriebe As ICollection(Of Kundenbetriebe) = New HashSet(Of Kundenbetriebe)
    Public Overridable Property Verträge As ICollection(Of Verträge) = New HashSet(Of Verträge)

End Class

Public Class Kundenbetriebe
    Public Property BetriebUID As Guid
    Public Property KundeUID As Guid
    ''' <summary>
    ''' KategorieUID and GruppeUID are Nullable, so a site may exist without a category or group;
    ''' the Kategorien and Gruppen references are separate properties and are not set from these
    ''' keys by this code.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Vorgangstyp As Int32
    Public Property OrgaLizenzObjekt As Int32
    Public Property Zusatz As String
    Public Property Kürzel As String
    Public Property SortId As Int32
    Public Property Farbe As Int32
    Public Property Strasse As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Webseite As String
    Public Property Telefon As String
    ''' <summary>
    ''' Both validity bounds are nullable here, unlike Kundenfirmen, where GültigAb is a plain Date.
    ''' </summary>
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property Notiz As String
    Public Property LeiterName As String
    Public Property LeiterTelefon As String
    Public Property LeiterEmail As String
    Public Property Öffnungszeiten As String
    Public Property Servicezeiten As String
    Public Property Adresstyp As Int32
    ''' <summary>
    ''' A site need not belong to a company; this key pairs with the Kundenfirmen reference below,
    ''' whose own Kundenbetriebe collection lists sites from the company side.
    ''' </summary>
    Public Property FirmaUID As Nullable(Of Guid)
    Public Property Email As String
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Ansprechpartner As ICollection(Of Ansprechpartner) = New HashSet(Of Ansprechpartner)
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kundenfirmen As Kundenfirmen
    Public Overridable Property TaskKunden As ICollection(Of TaskKunden) = New HashSet(Of TaskKunden)
    Public Overridable Property Termine As ICollection(Of Termine) = New HashSet(Of Termine)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte) = New HashSet(Of Kundenprojekte)
    Public Overridable Property SystemOrdner As ICollection(Of SystemOrdner) = New HashSet(Of SystemOrdner)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos) = New HashSet(Of Versandinfos)
    Public Overridable Property Vorgänge As ICollection(Of Vorgänge) = New HashSet(Of Vorgänge)
    Public Overridable Property Verträge As ICollection(Of Verträge) = New HashSet(Of Verträge)
    Public Overridable Property SystemInfos As ICollection(Of SystemInfo) = New HashSet(Of SystemInfo)
    Public Overridable Property Events As ICollection(Of Events) = New HashSet(Of Events)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen) = New HashSet(Of Raumreservierungen)

End Class

Public Class KundenKontaktaufnahmen
    Public Property KontaktaufnahmeUID As Guid
    Public Property KundeUID As Guid
    Public Property TypUID As Nullable(Of Guid)
    ''' <summary>
    ''' AufgabeUID is optional and pairs with the Tasks reference, just as TypUID pairs with Typen.
    ''' </summary>
    Public Property AufgabeUID As Nullable(Of Guid)
    Public Property Datum As Date
    Public Property KontaktDurch As Int32
    Public Property Grund As String
    Public Property Aktion As String
    Public Property Dauer As Decimal
    Public Overridable Property Typen As Typen
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Tasks As Tasks

End Class

Public Class Kundenherkünfte
    Public Property KundenherkunftUID As Guid
    Public Property Bezeichnung As String
    Public Property SortId As Int32
    Public Property Farbe As Int32
    Public Property Notiz As String
    Public Property Datum As Nullable(Of Date)
    ''' <summary>
    ''' Starts empty, so an origin with no customers yields a collection with Count 0 rather than
    ''' Nothing.
    ''' </summary>
    Public Overridable Property Kunden As ICollection(Of Kunden) = New HashSet(Of Kunden)

End Class
