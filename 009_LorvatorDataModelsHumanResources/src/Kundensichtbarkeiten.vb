''' <summary>
''' Ties a Kunden record to one FST_Betriebe and one FST_Abteilungen entry; because all three UIDs
''' are non-nullable, every row must carry both BetriebUID and AbteilungUID.
''' </summary>
Public Class Kundensichtbarkeiten
    Public Property SichtbarkeitUID As Guid
    Public Property KundeUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid


    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property Kunden As Kunden

End Class
