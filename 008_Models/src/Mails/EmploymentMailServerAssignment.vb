' Assigns an employment to a mail server, optionally limited to a validity date range.
Namespace Mails

	Public Class EmploymentMailServerAssignment
		Public Property Id As Guid
		Public Property EmploymentId As Guid
		Public Property EmploymentName As String
		Public Property ServerId As Guid
		Public Property ServerName As String
		Public Property ValidFrom As Date?
		Public Property ValidTo As Date?

	End Class

End Namespace
