''' <summary>
''' Side till of a money account (Geldkonten) with its float (Wechselgeld); its daily counts
''' are Tagesstückelungen.
''' </summary>
Public Class Nebenkassen

    Public Property NebenkasseUID As System.Guid
    Public Property GeldkontoUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Wechselgeld As Nullable(Of Decimal)
    Public Property Aktiv As Boolean
    Public Property Storniert As Boolean

    Public Overridable Property Geldkonten As Geldkonten

End Class
