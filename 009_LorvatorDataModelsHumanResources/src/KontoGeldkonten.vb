''' <summary>
''' Links one account to one money account as a row with its own key.
''' </summary>
Public Class KontoGeldkonten
    Public Property ZuweisungUID As Guid
    Public Property KontoUID As Guid
    Public Property GeldkontoUID As Guid

    Public Overridable Property Geldkonten As Geldkonten
    Public Overridable Property Konten As Konten

End Class
