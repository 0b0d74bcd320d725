' Assigns one resource plan to one reservation, holding only identifiers and navigation properties
' to both records.
Imports System

Public Class ReservierteRessourcenPläne
    Public Sub New()
    End Sub
    Public Property ZuweisungUID As System.Guid
    Public Property ReservierungUID As System.Guid
    Public Property RessourcenPlanUID As System.Guid

    Public Overridable Property RessourcenPläne As RessourcenPläne
    Public Overridable Property Reservierungen As Reservierungen
End Class
