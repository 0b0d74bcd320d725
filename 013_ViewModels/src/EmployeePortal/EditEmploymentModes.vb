' Selects whether an employment is only shown, edited and sent as a message, or edited and saved.
Imports Models.EmployeePortal

Namespace EmployeePortal
#Region "Class Contact"

#Region "Enums"

	Public Enum EditEmploymentModes
		VisualizeOnly
		EditAndSendAsMessage
		EditAndSave
	End Enum

#End Region

#Region "Interfaces"

#End Region
#End Region

End Namespace
