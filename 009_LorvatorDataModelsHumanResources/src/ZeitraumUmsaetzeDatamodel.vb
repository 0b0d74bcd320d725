''' <summary>
''' Flat lookup records for imported revenue data: product groups, currencies and payment methods.
''' Each pairs an import GUID with a BestandId, its own numeric id and a GeändertAm timestamp.
''' </summary>
Public Class ZeitraumUmsätzeWarengruppen
    Public Property ImportWarengruppeUID As Guid
    Public Property BestandId As Integer
    Public Property WarengruppeId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property GeändertAm As Date
End Class

''' <summary>
''' Same shape as the product-group record, but without a short code or sort order.
''' </summary>
Public Class ZeitraumUmsätzeWährungen
    Public Property ImportWährungUID As Guid
    Public Property BestandId As Integer
    Public Property WährungId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class

Public Class ZeitraumUmsätzeZahlwege
    Public Property ImportZahlwegUID As Guid
    Public Property BestandId As Integer
    Public Property ZahlwegId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class
