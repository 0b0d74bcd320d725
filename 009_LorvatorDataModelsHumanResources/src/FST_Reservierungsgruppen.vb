' Holds a Reservierungsgruppen record with Guid and integer identifiers and an Icon byte array.
' Its Overridable Reservierungen collection starts as an empty HashSet, so a new instance can be
' added to without a null check.
Partial Public Class FST_Reservierungsgruppen

Public Property ReservierungsgruppeUID As System.Guid
Public Property ReservierungsgruppeId As Integer
Public Property Bezeichnung As String
Public Property Kürzel As String
Public Property SortId As Integer
Public Property Farbe As Integer
Public Property Bemerkung As String
Public Property Icon As Byte()
Public Property Storno As Boolean

Public Overridable Property Reservierungen As ICollection(Of Reservierungen) = New HashSet(Of Reservierungen)

End Class
