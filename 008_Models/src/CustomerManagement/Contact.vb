' Holds a contact's personal data alongside the address, customer and state values it refers to,
' each kept as its own flat property. CopyFrom updates an existing instance in place from another
' one and leaves the instance's ContactUID untouched.
Namespace CustomerManagement
Public Class Contact
	Public Property ContactUID As Guid

	Public Property Birthday As DateTime?
	Public Property Firstname As String
	Public Property [Function] As String
	Public Property Lastname As String
	Public Property Nickname As String
	Public Property Note As String
	Public Property SortId As Integer
	Public Property ValidFrom As Date
	''' <summary>
	''' ValidTo is nullable while ValidFrom is not, so only the end of the validity range may be
	''' absent.
	''' </summary>
	Public Property ValidTo As Date?

	Public Property City As String
	Public Property Postcode As String
	Public Property Street As String

	Public Property AddressUID As Guid?
	Public Property AddressName As String

	Public Property CustomerUID As Guid
	Public Property CustomerName As String

	Public Property StateUID As Guid?
	Public Property StateColor As Integer
	Public Property StateName As String


	''' <summary>
	''' Copies every property except ContactUID, so the target keeps its own key. A Nothing argument
	''' returns early and leaves the target unchanged.
	''' </summary>
	Public Sub CopyFrom(other As Contact)
		If other Is Nothing Then
			Return
		End If

		Me.CustomerName = other.CustomerName
		Me.CustomerUID = other.CustomerUID

		Me.Birthday = other.Birthday
		Me.Firstname = other.Firstname
		Me.Function = other.Function
		Me.Lastname = other.Lastname
		Me.Nickname = other.Nickname
		Me.Note = other.Note
		Me.SortId = other.SortId
		Me.ValidFrom = other.ValidFrom
		Me.ValidTo = other.ValidTo

		Me.City = other.City
		Me.Postcode = other.Postcode
		Me.Street = other.Street

		Me.AddressUID = other.AddressUID
		Me.AddressName = other.AddressName

		Me.StateUID = other.StateUID
		Me.StateColor = other.StateColor
		Me.StateName = other.StateName
	End Sub

End Class
End Namespace
