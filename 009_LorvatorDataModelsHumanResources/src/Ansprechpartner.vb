''' <summary>
''' Describes a contact person belonging to a customer, with name, address, validity range, status,
''' note, sort order and birthday. The nullable fields (business link, status, end of validity and
''' birthday) may stay empty, while GültigAb is a plain Date and is Date.MinValue unless set. The
''' constructor starts all twelve collection properties as empty HashSets, so callers can add
''' related items without checking for Nothing. The single references Kunden, Kundenbetriebe and
''' Statuswerte are not created and stay Nothing until assigned. Tasks, Tasks1 and Tasks2, and
''' likewise Events and Events1, are separate collections of the same type and must not be mixed up.
''' All navigation properties are Overridable, so a derived type may replace them.
''' </summary>
Public Class Ansprechpartner
    Public Sub New()
        Me.AnsprechpartnerKontakte = New HashSet(Of AnsprechpartnerKontakte)()
        Me.Bankverbindungen = New HashSet(Of Bankverbindungen)()
        Me.TaskKunden = New HashSet(Of TaskKunden)()
        Me.TerminKundenTeilnehmer = New HashSet(Of TerminKundenTeilnehmer)()
        Me.Kundenprojektpartner = New HashSet(Of Kundenprojektpartner)()
        Me.Tasks = New HashSet(Of Tasks)()
        Me.Tasks1 = New HashSet(Of Tasks)()
        Me.Tasks2 = New HashSet(Of Tasks)()
        Me.Events = New HashSet(Of Events)()
        Me.Events1 = New HashSet(Of Events)()
        Me.Raumreservierungen = New HashSet(Of Raumreservierungen)()
        Me.EventFunctions = New HashSet(Of EventFunctions)()
    End Sub

    Public Property AnsprechpartnerUID As Guid
    Public Property KundeUID As Guid
    Public Property BetriebUID As Nullable(Of Guid)
    Public Property Funktion As String
    Public Property Vorname As String
    Public Property Nachname As String
    Public Property Rufname As String
    Public Property Straße As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property GültigAb As Date
    Public Property GültigBis As Nullable(Of Date)
    Public Property StatusUID As Nullable(Of Guid)
    Public Property Notiz As String
    Public Property SortId As Integer
    Public Property Geburtstag As Nullable(Of Date)

    Public Overridable Property Kunden As Kunden
    Public Overridable Property AnsprechpartnerKontakte As ICollection(Of AnsprechpartnerKontakte)
    Public Overridable Property Bankverbindungen As ICollection(Of Bankverbindungen)
    Public Overridable Property TaskKunden As ICollection(Of TaskKunden)
    Public Overridable Property Kundenbetriebe As Kundenbetriebe
    Public Overridable Property TerminKundenTeilnehmer As ICollection(Of TerminKundenTeilnehmer)
    Public Overridable Property Kundenprojektpartner As ICollection(Of Kundenprojektpartner)
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Tasks1 As ICollection(Of Tasks)
    Public Overridable Property Tasks2 As ICollection(Of Tasks)
    Public Overridable Property Events As ICollection(Of Events)
    Public Overridable Property Events1 As ICollection(Of Events)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions)

End Class
