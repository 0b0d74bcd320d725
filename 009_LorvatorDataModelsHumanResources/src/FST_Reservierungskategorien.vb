' Has the same fields as FST_Reservierungsgruppen, including Icon and Storno. Reservierungen
' starts as an empty HashSet, which ignores an added item equal to one it already holds.
Partial Public Class FST_Reservierungskategorien

Public Property ReservierungskategorieUID As System.Guid
Public Property ReservierungskategorieId As Integer
Public Property Bezeichnung As String
Public Property Kürzel As String
Public Property SortId As Integer
Public Property Farbe As Integer
Public Property Bemerkung As String
Public Property Icon As Byte()
Public Property Storno As Boolean

Public Overridable Property Reservierungen As ICollection(Of Reservierungen) = New HashSet(Of Reservierungen)

End Class
