''' <summary>
''' Entity row that ties a ZeitUID and a LeistungstypUID to an Anzahl and Faktor; the Overridable
''' navigation properties let Entity Framework lazy-load the related objects.
''' </summary>
Public Class ADR_Zeiten_Leistungen
    Public Property LeistungUID As System.Guid
    Public Property ZeitUID As System.Guid
    Public Property LeistungstypUID As System.Guid
    Public Property Anzahl As Single
    Public Property Faktor As Single
    Public Property Notiz As String

    Public Overridable Property ADR_Zeiten As ADR_Zeiten
    Public Overridable Property Typen As Typen
End Class
