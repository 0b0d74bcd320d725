' Holds one license key of a customer, with optional group, state and type references, a validity
' range whose end may be absent, a deletion flag and its creator.
Namespace CustomerManagement
Public Class LicenseKey
	Public Property LicenseKeyUID As Guid
	Public Property CustomerUID As Guid
	Public Property GroupUID As Guid?
	Public Property StateUID As Guid?
	Public Property TypeUID As Guid?

	Public Property Id As String
	Public Property IsDeleted As Boolean
	Public Property Name As String
	Public Property Note As String
	Public Property ValidFrom As Date
	Public Property ValidTo As Date?

	Public Property CreatorUID As Guid
	Public Property CreatorName As String
End Class
End Namespace
