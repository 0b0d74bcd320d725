''' <summary>
''' Dated info entry keyed by info type, with an optional numeric value and a note.
''' </summary>
Public Class Info_Einträge

	Public Property InfotypUID As Guid
	Public Property Datum As Date
	Public Property InfoID As Integer
	Public Property Wert As Nullable(Of Double)
	Public Property Notiz As String

End Class
