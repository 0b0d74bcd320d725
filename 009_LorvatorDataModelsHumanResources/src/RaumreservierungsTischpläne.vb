' Links one room reservation to one seating plan by their identifiers, with a label and an
' optional validity period; the navigation properties expose both linked records.
Imports System

Public Class RaumreservierungsTischpläne
    Public Sub New()
    End Sub
    Public Property ZuweisungUID As System.Guid
    Public Property ReservierungUID As System.Guid
    Public Property TischplanUID As System.Guid
    Public Property Bezeichnung As String
    Public Property GültigVon As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property Notiz As String

    Public Overridable Property Tischpläne As Tischpläne
    Public Overridable Property Raumreservierungen As Raumreservierungen
End Class
