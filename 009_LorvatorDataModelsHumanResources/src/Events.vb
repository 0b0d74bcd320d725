' Holds one event record as plain data: scalar properties carry its own values, Guid-typed
' properties hold keys of related records, and the Overridable properties hold those related
' objects and child collections. The only work done here is creating every collection, so a new
' instance can be filled and its collections added to at once without null checks. Because the
' class is Partial, further members may be declared in another part of the same class.
Imports System
Imports System.Collections.Generic

Partial Public Class Events
    ''' <summary>
    ''' EventUID and BetriebUID are not nullable, so an instance that has not been assigned holds
    ''' Guid.Empty in both.
    ''' </summary>
    Public Property EventUID As System.Guid

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Integer

    Public Property Farbe As Integer

    Public Property EventKategorieUID As Nullable(Of System.Guid)

    Public Property EventGruppeUID As Nullable(Of System.Guid)

    Public Property BetriebUID As System.Guid

    Public Property IdPrefix As String

    ''' <summary>
    ''' Id is nullable, so an event may carry IdPrefix and IdSuffix text with no number at all, and
    ''' a missing number reads as Nothing rather than 0.
    ''' </summary>
    Public Property Id As Nullable(Of Integer)

    Public Property IdSuffix As String

    Public Property Notiz As String

    ''' <summary>
    ''' The Date properties declared without Nullable (StartDatum, EndeDatum, WunschDeadline,
    ''' ErinnerungsEmailAm and AnzeigenAb) default to 1 January 0001 until assigned, so that value,
    ''' not Nothing, is what an unset date looks like.
    ''' </summary>
    Public Property StartDatum As Date

    ''' <summary>
    ''' Start and end times are TimeSpan values kept apart from StartDatum and EndeDatum, and they
    ''' may be Nothing while the matching date is always present.
    ''' </summary>
    Public Property StartZeit As Nullable(Of System.TimeSpan)

    Public Property GanzerTag As Boolean

    Public Property Dienstbeginn As Nullable(Of System.TimeSpan)

    Public Property StartVorbereitung As Nullable(Of Date)

    Public Property Mehrtägig As Boolean

    Public Property EndeDatum As Date

    Public Property EndeZeit As Nullable(Of System.TimeSpan)

    Public Property Stempelbar As Boolean

    Public Property QuickCode As String

    Public Property WunschDeadline As Date

    Public Property ErinnerungsEmailAm As Date

    Public Property InMitarbeiterPortalAnzeigen As Boolean

    Public Property AnzeigenAb As Date

    Public Property AnzahlPersonen As Integer

    Public Property AnzahlKinder As Integer

    Public Property Ansprechpartner As String

    Public Property AnsprechpartnerTelefon As String

    Public Property ReservierungUID As Nullable(Of Guid)

    Public Property Storniert As Boolean

    Public Property KundeUID As Nullable(Of Guid)

    ''' <summary>
    ''' Standardmäßig Ansprechpartner des Kunden, der die Veranstaltung gebucht hat.
    ''' </summary>
    Public Property Ansprechpartner1UID As Nullable(Of Guid)

    ''' <summary>
    ''' Alternativer Ansprechpartner 2.
    ''' </summary>
    Public Property Ansprechpartner2UID As Nullable(Of Guid)


    Public Property StatusUID As Nullable(Of Guid)

    Public Property AnzahlGästeBis As Integer

    Public Property BudgetStunden As Decimal

    Public Property EndeNachbereitung As Nullable(Of Date)

    Public Property DokumenteOrdner As String

    Public Property DokumentePräfix As String

    Public Property DokumenteSuffix As String

    Public Property BudgetKosten As Decimal

    ''' <summary>
    ''' ParentUID and RootUID are both nullable, so an event with neither set has no parent link.
    ''' Nothing in this class checks that they name existing events.
    ''' </summary>
    Public Property ParentUID As Nullable(Of Guid)

    Public Property RootUID As Nullable(Of Guid)

    Public Property KundenadresseUID As Nullable(Of Guid)

    Public Property IstVorlage As Boolean

    Public Property Sichtbarkeitsberechtigung As Integer


    ''' <summary>
    ''' Each collection starts as an empty HashSet, so it is never Nothing on a fresh instance
    ''' unless it is reassigned. Adding an element already present, by the element type's equality,
    ''' keeps a single entry.
    ''' </summary>
    Public Overridable Property PostEvents As ICollection(Of PostEvents) = New HashSet(Of PostEvents)

    Public Overridable Property ADR_Wünsche As ICollection(Of ADR_Wünsche) = New HashSet(Of ADR_Wünsche)

    Public Overridable Property Agenden As ICollection(Of Agenden) = New HashSet(Of Agenden)

    Public Overridable Property Eventbearbeiter As ICollection(Of Eventbearbeiter) = New HashSet(Of Eventbearbeiter)

    Public Overridable Property Eventlocations As ICollection(Of Eventlocations) = New HashSet(Of Eventlocations)

    ''' <summary>
    ''' Single references have no initialiser and start as Nothing. They sit beside key properties
    ''' with related names, such as Ansprechpartner1UID, and nothing in this class keeps a reference
    ''' and its key in step.
    ''' </summary>
    Public Overridable Property Ansprechpartner1 As Ansprechpartner

    Public Overridable Property Ansprechpartner2 As Ansprechpartner

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property Gruppen As Gruppen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property Kunden As Kunden

    Public Overridable Property Kundenbetriebe As Kundenbetriebe

    Public Overridable Property Reservierungen As Reservierungen

    ''' <summary>
    ''' Events1 and Events11 are both collections of Events, and Events2 and Events3 are both single
    ''' Events, so each links this event to other events. This class alone does not show whether
    ''' each one follows ParentUID or RootUID.
    ''' </summary>
    Public Overridable Property Events1 As ICollection(Of Events) = New HashSet(Of Events)

    Public Overridable Property Events2 As Events

    Public Overridable Property Statuswerte As Statuswerte

    Public Overridable Property Events11 As ICollection(Of Events) = New HashSet(Of Events)

    Public Overridable Property Events3 As Events

    Public Overridable Property EventTeilnehmer As ICollection(Of EventTeilnehmer) = New HashSet(Of EventTeilnehmer)

    Public Overridable Property KundenprojektEvents As ICollection(Of KundenprojektEvents) = New HashSet(Of KundenprojektEvents)

    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)

    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen) = New HashSet(Of Raumreservierungen)

    Public Overridable Property EventFunctions As ICollection(Of EventFunctions) = New HashSet(Of EventFunctions)

    Public Overridable Property MapMarker As ICollection(Of MapMarker) = New HashSet(Of MapMarker)

    Public Overridable Property ADR_Verfügbarkeiten As ICollection(Of ADR_Verfügbarkeiten) = New HashSet(Of ADR_Verfügbarkeiten)

    Public Overridable Property Budgets As ICollection(Of Budgets) = New HashSet(Of Budgets)

    Public Overridable Property Termine As ICollection(Of Termine) = New HashSet(Of Termine)

    Public Overridable Property Buchungen As ICollection(Of Buchungen) = New HashSet(Of Buchungen)
End Class
