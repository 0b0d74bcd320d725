' Two plain data classes: DayInfo holds one dated entry of an info type, with an optional numeric
' value and a note, and DayInfoType describes the info type itself.
Namespace Plans.DayInfos
	Public Class DayInfo

		Public Property InfotypeId As Guid

		Public Property InfotypeName As String

		Public Property InfotypeColor As Integer

		Public Property InfotypeSortId As Integer

		Public Property Day As Date

		Public Property Id As Integer

		Public Property Value As Double?

		Public Property Note As String

	End Class

	Public Class DayInfoType

		Public Property InfotypeId As Guid

		Public Property InfotypeName As String

		Public Property InfotypeColor As Integer

		Public Property InfotypeSortId As Integer

		''' <summary>
		''' BusinessIds and DepartmentIds start as empty arrays, so callers can enumerate them
		''' without a null check unless they are set to Nothing.
		''' </summary>
		Public Property BusinessIds As IEnumerable(Of Guid) = New Guid() {}

		Public Property DepartmentIds As IEnumerable(Of Guid) = New Guid() {}

	End Class
End Namespace
