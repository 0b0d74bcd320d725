' Has the same Id, text, sort, Icon and Storno fields as FST_Reservierungsgruppen, but links to
' two collections, ReservierteRäume and Reservierungen. Each starts as an empty HashSet, so
' neither is Nothing on a new instance.
Partial Public Class FST_Reservierungstypen

Public Property ReservierungstypUID As System.Guid
Public Property ReservierungstypId As Integer
Public Property Bezeichnung As String
Public Property Kürzel As String
Public Property SortId As Integer
Public Property Farbe As Integer
Public Property Bemerkung As String
Public Property Icon As Byte()
Public Property Storno As Boolean

Public Overridable Property ReservierteRäume As ICollection(Of ReservierteRäume) = New HashSet(Of ReservierteRäume)
Public Overridable Property Reservierungen As ICollection(Of Reservierungen) = New HashSet(Of Reservierungen)

End Class
