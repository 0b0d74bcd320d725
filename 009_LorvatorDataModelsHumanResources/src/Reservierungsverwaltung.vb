' Plain data classes describe a reservation, the rooms it books, the staff assigned to it and its
' change history. Reservierungen is the hub: the other three classes each carry a ReservierungUID
' and a Reservierungen reference back to it, while Reservierungen holds collections of them. The
' constructors fill every collection with an empty HashSet, so callers can add items at once. None
' of the classes hold logic or check their values.
Imports System.ComponentModel.DataAnnotations
Imports HumanResourcesEnums.Reservation

Public Class ReservierteRäume

    ''' <summary>
    ''' The set starts empty rather than Nothing, so Add works without a null check. Neither class
    ''' overrides Equals, so the set tells items apart by reference.
    ''' </summary>
    Public Sub New()
        ReservierungsToDos = New HashSet(Of ReservierungsToDos)
    End Sub

#Region "Properties"
    Public Property ReservierterRaumUID As Guid
    Public Property ReservierungUID As Guid
    Public Property RaumUID As Guid
    ''' <summary>
    ''' Von and Bis hold only a TimeSpan, without a date, unlike Start and Ende on Reservierungen.
    ''' Nothing here checks that Von comes before Bis.
    ''' </summary>
    Public Property Von As TimeSpan
    Public Property Bis As TimeSpan
    Public Property ReservierungstypUID As Guid
    Public Property VorbereitungDauer As Double
    Public Property NachbereitungDauer As Double
    Public Property NachbereitungNotiz As String
    Public Property AnzahlPersonen As Integer
    Public Property NotizService As String
    Public Property NotizSpeisen As String

#End Region

#Region "Navigation Properties"
    ''' <summary>
    ''' Nothing in this class keeps these references in step with RaumUID or ReservierungstypUID.
    ''' </summary>
    Public Overridable Property FST_Räume As FST_Räume
    Public Overridable Property FST_Reservierungstypen As FST_Reservierungstypen

    ''' <summary>
    ''' Overridable lets a subclass replace these getters and setters.
    ''' </summary>
    Public Overridable Property ReservierungsToDos As ICollection(Of ReservierungsToDos)
    Public Overridable Property Reservierungen As Reservierungen

#End Region

End Class

Public Class Reservierungen

    ''' <summary>
    ''' All eight collections are created here, but the single references such as Termine and Kunden
    ''' stay Nothing until they are assigned.
    ''' </summary>
    Public Sub New()
        ReservierteRäume = New HashSet(Of ReservierteRäume)
        ReservierteRessourcen = New HashSet(Of ReservierteRessourcen)
        ReservierteRessourcenPläne = New HashSet(Of ReservierteRessourcenPläne)
        ReservierungsBearbeiter = New HashSet(Of ReservierungsBearbeiter)
        Reservierungshistorie = New HashSet(Of Reservierungshistorie)
        ReservierungsToDos = New HashSet(Of ReservierungsToDos)
        Tasks = New HashSet(Of Tasks)
        Events = New HashSet(Of Events)
    End Sub

#Region "Properties"

    Public Property ReservierungUID As Guid
    ''' <summary>
    ''' The Nullable Guids mark links that may be absent. BetriebUID is a plain Guid, so it reads as
    ''' Guid.Empty when it is never set.
    ''' </summary>
    Public Property ReservierungskategorieUID As Nullable(Of Guid)
    Public Property ReservierungsgruppeUID As Nullable(Of Guid)
    Public Property ReservierungstypUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property VorbereitungStart As Nullable(Of Date)
    Public Property VorbereitungEnde As Nullable(Of Date)
    Public Property Start As Date
    Public Property Ende As Date
    ''' <summary>
    ''' Status is a plain Integer, so any whole number is accepted.
    ''' </summary>
    Public Property Status As Integer
    Public Property KundeUID As Nullable(Of Guid)
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Nullable(Of Guid)
    Public Property AnzahlPersonen As Integer
    Public Property Storniert As Boolean
    Public Property CheckIn As Nullable(Of Date)
    Public Property CheckOut As Nullable(Of Date)
    Public Property NoShow As Boolean
    Public Property Notiz As String
    Public Property TerminUID As Nullable(Of Guid)

#End Region

#Region "Navigation Properties"
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Reservierungsgruppen As FST_Reservierungsgruppen
    Public Overridable Property FST_Reservierungskategorien As FST_Reservierungskategorien
    Public Overridable Property FST_Reservierungstypen As FST_Reservierungstypen
    Public Overridable Property ReservierteRäume As ICollection(Of ReservierteRäume)
    Public Overridable Property ReservierteRessourcen As ICollection(Of ReservierteRessourcen)
    Public Overridable Property ReservierteRessourcenPläne As ICollection(Of ReservierteRessourcenPläne)
    Public Overridable Property Termine As Termine
    Public Overridable Property ReservierungsBearbeiter As ICollection(Of ReservierungsBearbeiter)
    Public Overridable Property Reservierungshistorie As ICollection(Of Reservierungshistorie)
    Public Overridable Property ReservierungsToDos As ICollection(Of ReservierungsToDos)
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Events As ICollection(Of Events)

#End Region
End Class

''' <summary>
''' This class has no constructor because it holds no collections. Each instance ties one
''' reservation to one employment through ZuweisungUID.
''' </summary>
Public Class ReservierungsBearbeiter

    Public Property ZuweisungUID As Guid
    Public Property ReservierungUID As Guid
    Public Property BeschäftigungUID As Guid

#Region "Navigation Properties"
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Reservierungen As Reservierungen
#End Region
End Class

Public Class Reservierungshistorie

    ''' <summary>
    ''' Each instance records one action on a reservation. BearbeiterUID sits beside the
    ''' FST_Benutzer reference.
    ''' </summary>
    Public Property HistorieUID As Guid
    Public Property ReservierungUID As Guid
    Public Property Datum As Date
    Public Property BearbeiterUID As Guid
    Public Property Aktion As Integer
    Public Property ProgId As Integer
    Public Property Notiz As String
#Region "Navigation Properties"
    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property Reservierungen As Reservierungen
#End Region
End Class
