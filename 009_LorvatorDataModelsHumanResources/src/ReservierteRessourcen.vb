' Records how many units of one resource a reservation uses and the price per time unit, linking
' resource and reservation by identifier.
Imports System

Public Class ReservierteRessourcen
    Public Sub New()
    End Sub
    Public Property EntleihungsUID As System.Guid
    Public Property ReservierungUID As System.Guid
    Public Property RessourceUID As System.Guid
    Public Property Anzahl As Integer
    Public Property PreisJeZeiteinheit As Decimal

    Public Overridable Property Ressourcen As Ressourcen
    Public Overridable Property Reservierungen As Reservierungen
End Class
