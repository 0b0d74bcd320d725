' Plain entity with scalar columns only and no navigation properties, so nothing else is reachable
' from it.
Imports Lorvator
Imports Lorvator.Conversions

Public Class FST_Tagesklassen

    Public Property TagesklasseUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Bemerkung As String
    Public Property Storno As Boolean

End Class
