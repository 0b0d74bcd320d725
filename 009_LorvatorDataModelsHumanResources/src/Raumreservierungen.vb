' Holds one room reservation as plain data: key and reference identifiers, time span, head count,
' pricing and notes, plus navigation properties to the related records. The constructor is the
' only logic. It gives both collection properties an empty set, so a new reservation can take
' seating plans and tasks at once.
Imports System
Imports System.Collections.Generic

Public Class Raumreservierungen
    Public Sub New()
        ' Starting with empty sets rather than Nothing lets callers add items without a null
        ' check, and a HashSet ignores adding the same instance twice.
        Me.RaumreservierungsTischpläne = New HashSet(Of RaumreservierungsTischpläne)()
        Me.Tasks = New HashSet(Of Tasks)()
    End Sub

    Public Property ReservierungUID As System.Guid
    Public Property RaumUID As System.Guid
    Public Property BearbeiterUID As System.Guid
    Public Property ErstellerUID As System.Guid
    ''' <summary>
    ''' Nullable identifiers mark optional references, unlike the four plain Guid identifiers above,
    ''' which cannot hold Nothing.
    ''' </summary>
    Public Property StatusUID As Nullable(Of System.Guid)
    Public Property EventUID As Nullable(Of System.Guid)
    Public Property MeetingUID As Nullable(Of System.Guid)
    Public Property KundeUID As Nullable(Of System.Guid)
    Public Property AnsprechpartnerUID As Nullable(Of System.Guid)
    Public Property Beginn As Date
    Public Property Ende As Date
    Public Property AnzahlPersonen As Integer
    Public Property Preisintervall As Integer
    Public Property PreisJeIntervall As Single
    Public Property ErstelltAm As Date
    Public Property Notiz As String
    Public Property Titel As String
    Public Property KundenbetriebUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property AnzahlZeitintervalle As Integer
    Public Property VorbereitungAb As Nullable(Of Date)
    Public Property NachbereitungBis As Nullable(Of Date)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Events As Events
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Ansprechpartner As Ansprechpartner
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Räume As Räume
    Public Overridable Property Termine As Termine
    Public Overridable Property RaumreservierungsTischpläne As ICollection(Of RaumreservierungsTischpläne)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Typen As Typen
    Public Overridable Property Kundenbetriebe As Kundenbetriebe

End Class
