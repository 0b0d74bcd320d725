' Holds one record keyed by the non-nullable PLZ and Datum values, followed by five parallel field
' groups suffixed _Tag, _06, _11, _17 and _23. Each group has the same shape: a nullable TypID
' integer, nullable Min and Max doubles and a Notiz string. Any group can therefore stay empty
' independently of the others. Being Partial, the class may gain members elsewhere.
Partial Public Class Wetterdaten

    Public Property PLZ As Integer

    Public Property Datum As Date

    Public Property TypID_Tag As System.Nullable(Of Integer)

    Public Property Min_Tag As System.Nullable(Of Double)

    Public Property Max_Tag As System.Nullable(Of Double)

    Public Property Notiz_Tag As String

    Public Property TypID_06 As System.Nullable(Of Integer)

    Public Property Min_06 As System.Nullable(Of Double)

    Public Property Max_06 As System.Nullable(Of Double)

    Public Property Notiz_06 As String

    Public Property TypID_11 As System.Nullable(Of Integer)

    Public Property Min_11 As System.Nullable(Of Double)

    Public Property Max_11 As System.Nullable(Of Double)

    Public Property Notiz_11 As String

    Public Property TypID_17 As System.Nullable(Of Integer)

    Public Property Min_17 As System.Nullable(Of Double)

    Public Property Max_17 As System.Nullable(Of Double)

    Public Property Notiz_17 As String

    Public Property TypID_23 As System.Nullable(Of Integer)

    Public Property Min_23 As System.Nullable(Of Double)

    Public Property Max_23 As System.Nullable(Of Double)

    Public Property Notiz_23 As String

End Class
