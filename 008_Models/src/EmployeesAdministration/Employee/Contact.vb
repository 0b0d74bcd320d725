Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employee

''' <summary>
''' Holds one contact entry as plain properties, tied to another record through LinkType and
''' LinkUID, with optional validity dates, a visibility level and a standard flag.
''' </summary>
Public Class Contact
	Property ContactUID As Guid
	Property LinkType As KontaktLinkTypen
	''' <summary>
	''' EmployeeUID also reads this value, whatever LinkType is set to.
	''' </summary>
	Property LinkUID As Guid
	''' <summary>
	''' Alias of LinkUID, so setting either property changes both.
	''' </summary>
	Property EmployeeUID As Guid
		Get
			Return LinkUID
		End Get
		Set(ByVal value As Guid)
			LinkUID = value
		End Set
	End Property
	Property Description As String
	Property Value As String
	Property Type As KontaktTypen
	Property ValidFrom As Date?
	Property ValidUntil As Date?
	Property VisibilityLevel As Sichtbarkeitslevel
	Property IsStandard As Boolean

	Property TypeImage As Byte()
End Class

End Namespace
