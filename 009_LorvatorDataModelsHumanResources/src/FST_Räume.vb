' Holds an FST_Räume record linked to an FST_Betriebe and an FST_Raumgruppen through BetriebUID
' and RaumgruppeUID, each with a matching reference property. It has integer AnzahlPersonen and
' AnzahlSitzplätze and a Double GrößeQuadratmeter. GültigAb, GültigBis and ImportID are Nullable
' and may be Nothing. ReservierteRäume starts as an empty HashSet.
Partial Public Class FST_Räume

Public Property RaumUID As System.Guid
Public Property RaumId As Integer
Public Property Bezeichnung As String
Public Property Kürzel As String
Public Property SortId As Integer
Public Property Farbe As Integer
Public Property Bemerkung As String
Public Property BetriebUID As System.Guid
Public Property RaumgruppeUID As System.Guid
Public Property AnzahlPersonen As Integer
Public Property AnzahlSitzplätze As Integer
Public Property GültigAb As Nullable(Of Date)
Public Property GültigBis As Nullable(Of Date)
Public Property GrößeQuadratmeter As Double
Public Property ImportID As Nullable(Of Integer)
Public Property Storno As Boolean

Public Overridable Property FST_Betriebe As FST_Betriebe
Public Overridable Property FST_Raumgruppen As FST_Raumgruppen
Public Overridable Property ReservierteRäume As ICollection(Of ReservierteRäume) = New HashSet(Of ReservierteRäume)

End Class
