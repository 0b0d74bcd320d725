Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Recipient of a staff notice (Nachrichten): an employment or a user, or a whole company,
''' department, workplace, activity or role, with the days and occasions on which the notice is
''' shown. Absender… and Empfänger… name the sender and the receiver.
''' </summary>
Public Class Nachrichtenempfänger

    Public Property NachrichtenempfängerUID As System.Guid
    Public Property NachrichtUID As System.Guid
    Public Property AbsenderIstBenutzer As Boolean
    Public Property AbsenderBenutzerUID As Nullable(Of Guid)
    Public Property AbsenderBeschäftigungUID As Nullable(Of Guid)
    Public Property EmpfängerIstBenutzer As Boolean
    Public Property EmpfängerBenutzerUID As Nullable(Of Guid)
    Public Property EmpfängerBeschäftigungUID As Nullable(Of Guid)
    Public Property BetriebUID As Nullable(Of Guid)
    Public Property AbteilungUID As Nullable(Of Guid)
    Public Property ArbeitsplatzUID As Nullable(Of Guid)
    Public Property TätigkeitUID As Nullable(Of Guid)
    Public Property RolleUID As Nullable(Of Guid)

    ''' <summary>
    ''' How often the notice is shown before it counts as read, and whether it shows on
    ''' coming (AnzeigeKommt), going (AnzeigeGeht) and to the first one in the company.
    ''' </summary>
    Public Property AnzeigeAnzahl As Integer
    Public Property AnzeigeKommt As Integer
    Public Property AnzeigeGeht As Integer
    Public Property AnzeigeErsterImBetrieb As Boolean
    Public Property AnzeigeMontag As Boolean
    Public Property AnzeigeDienstag As Boolean
    Public Property AnzeigeMittwoch As Boolean
    Public Property AnzeigeDonnerstag As Boolean
    Public Property AnzeigeFreitag As Boolean
    Public Property AnzeigeSamstag As Boolean
    Public Property AnzeigeSonntag As Boolean
    Public Property Antwort As String
    Public Property Erledigt As Boolean

    Public Overridable Property Nachrichten As Nachrichten
    <ForeignKey("AbsenderBeschäftigungUID")>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    <ForeignKey("EmpfängerBeschäftigungUID")>
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    <ForeignKey("AbsenderBenutzerUID")>
    Public Overridable Property FST_Benutzer As FST_Benutzer
    <ForeignKey("EmpfängerBenutzerUID")>
    Public Overridable Property FST_Benutzer1 As FST_Benutzer
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
    Public Overridable Property FST_Rollen As FST_Rollen

End Class
