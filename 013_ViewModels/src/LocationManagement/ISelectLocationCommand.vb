' Lets a user pick a location and returns it.
Imports Models.LocationManagement

Namespace LocationManagement
	Public Interface ISelectLocationCommand
		Function SelectLocation() As Location
	End Interface
End Namespace
