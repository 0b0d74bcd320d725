' Plain data holder for an address linked to its owner through LinkTyp and LinkUID, with validity
' dates and a visibility level; its only logic is the EmployeeUID alias.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employee

Public Class Address
	Property AddressUID As Guid
	Property LinkTyp As AdressLinkTypen
	Property LinkUID As Guid
	''' <summary>
	''' Has no storage of its own: reading or writing it goes straight to LinkUID, so the two always
	''' match.
	''' </summary>
	Property EmployeeUID As Guid
		Get
			Return LinkUID
		End Get
		Set(ByVal value As Guid)
			LinkUID = value
		End Set
	End Property
	Property IsStandard As Boolean
	Property Street As String
	Property Supplement As String
	Property ZIP As String
	Property Town As String
	Property CountryCode As Ländercodes
	Property ValidFrom As Date?
	Property ValidUntil As Date?
	Property VisibilityLevel As Sichtbarkeitslevel

	Property Duration As String
	Property Country As String
	Property NullText As String
	Property IsEmpty As Boolean
End Class

End Namespace
