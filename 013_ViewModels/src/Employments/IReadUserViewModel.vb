' Enumerates the sources a login name can be built from, and the employee fields a generated
' password can draw on.
Namespace Employments
	Public Enum LoginNameGenerationOptions
		None
		Firstname
		LastName
		FirstAndLastName
		Nickname
		FirstLetterOfFirstNamePlusLastName
		DefaultEmail
		DefaultMobileNumber
		Email1OldFields
		Email2OldFields
		Initials
		StaffId
		BirthdayShortNoPoints
	End Enum

	Public Enum PasswordGenerationFields
		None
		Firstname
		LastName
		Nickname
		StaffId
		BirthdayShortNoPoints
		BirthdayNoYearNoPoints
		Initials
	End Enum

End namespace
