' Holds the personal details, contact data and portal and website logins of one employment. Equals
' and GetHashCode treat two instances as equal only through EmploymentUID, so every other field is
' ignored when comparing.
Namespace EmployeePortal
Public Class Employment
		Public Property EmploymentUID As Guid
	Public Property Birthday As Nullable(Of DateTime)
		Public Property Birthname As String
		Public Property Birthplace As String
	Public Property City As String
	Public Property Email As String
	Public Property FirstName As String
	Public Property Foto As Byte()
		Public Property InsuranceCompanyName As String
		Public Property InsuranceNumber As String
	Public Property LastName As String
	Public Property Nickname As String
	Public Property PostCode As String
	Public Property Street As String
	Public Property TaxId As String
	Public Property Telefone As String
	Public Property Telefone2 As String
	Public Property Telefone3 As String
	Public Property WebPortalLogin As String
	Public Property WebPortalPassword As String
	Public Property WebsiteLogin As String
	Public Property WebsitePassword As String

		''' <summary>
		''' TryCast also accepts subclasses. Nothing or any other type gives False. The double
		''' negation of &lt;&gt; simply means the two UIDs are equal.
		''' </summary>
		Public Overrides Function Equals(obj As Object) As Boolean
			Dim other As Employment = TryCast(obj, Employment)
			Return other IsNot Nothing AndAlso Not other.EmploymentUID <> EmploymentUID
		End Function

		''' <summary>
		''' Hashes the same key that Equals compares, so equal instances hash alike. Changing
		''' EmploymentUID while the instance is a dictionary key or set member makes it unreachable.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return EmploymentUID.GetHashCode()
		End Function
	End Class

End Namespace
