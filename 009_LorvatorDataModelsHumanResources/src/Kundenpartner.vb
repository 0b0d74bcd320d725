''' <summary>
''' Associates two Kunden records through KundeUID and PartnerUID, which are exposed as the
''' navigation properties Kunden and Kunden1, and can optionally tag the link with a Gruppen,
''' Kategorien and Statuswerte entry. GültigAb is a required Date, while GültigBis and the three
''' classification UIDs are nullable, so a row may have no end date and no classification; SortId is
''' a plain integer for ordering.
''' </summary>
Public Class Kundenpartner
    Public Property ZuweisungUID As Guid
    Public Property KundeUID As Guid
    Public Property PartnerUID As Guid
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property StatusUID As Guid?
    Public Property Funktion As String
    Public Property GültigAb As Date
    Public Property GültigBis As Date?
    Public Property Notiz As String
    Public Property SortId As Integer


    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kunden1 As Kunden
    Public Overridable Property Statuswerte As Statuswerte

End Class
