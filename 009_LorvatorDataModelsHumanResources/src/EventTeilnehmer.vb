' Entity type for a participant of an event, holding Guid keys to the event, participant, status
' and the creating and editing users, plus access, seating, ticket and timing data. Overridable
' navigation properties let Entity Framework substitute lazy-loading proxies.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class EventTeilnehmer
    Public Property EventTeilnehmerUID As System.Guid
    Public Property EventUID As System.Guid
    Public Property TeilnehmerUID As System.Guid
    ''' <summary>
    ''' Nullable, so a participant may have no status or Statuswerte row.
    ''' </summary>
    Public Property StatusUID As Nullable(Of System.Guid)
    Public Property ErstellerUID As System.Guid
    Public Property GeändertVonUID As Nullable(Of System.Guid)
    Public Property TeilnehmerTyp As Integer
    Public Property Funktion As String
    Public Property VIPLevel As Integer
    Public Property ZutrittPräfix As String
    Public Property ZutrittsCode As String
    Public Property Platzinfos As String
    Public Property EingeladenVon As String
    Public Property TicketId As String
    Public Property Herkunft As String
    Public Property ZutrittUm As Nullable(Of Date)
    Public Property AustrittUm As Nullable(Of Date)
    Public Property ErstelltAm As Date
    Public Property GeändertAm As Nullable(Of Date)

    ''' <summary>
    ''' Two navigation properties share this type; the keys each one follows are set outside this
    ''' class.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Events As Events

End Class
