''' <summary>
''' Holds one to-do entry tied to a reservation and a department, with an optional reserved room, a
''' required start date and optional end and reminder dates. Two nullable Guid keys, Mitarbeiter1UID
''' and Mitarbeiter2UID, sit beside two ADR navigation properties, and nothing here ties a key to a
''' property.
''' </summary>
Public Class ReservierungsToDos

    Public Property ReservierungsToDoUID As Guid

    Public Property ReservierungUID As Guid

    Public Property ReservierterRaumUID As Nullable(Of Guid)

    Public Property AbteilungUID As Guid

    Public Property Von As Date

    Public Property Bis As Nullable(Of Date)

    Public Property Erinnerung As Nullable(Of Date)

    Public Property Bezeichnung As String

    Public Property Notiz As String

    Public Property Mitarbeiter1UID As Nullable(Of Guid)

    Public Property Mitarbeiter2UID As Nullable(Of Guid)

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property ReservierteRäume As ReservierteRäume

    Public Overridable Property Reservierungen As Reservierungen

    Public Overridable Property ADR As ADR

    Public Overridable Property ADR1 As ADR

End Class
