' Edits the event with the given id, returning a Boolean result.
Namespace EventManagement.Commands
	Public Interface IEditEventCommand

		Function EditEvent(id As Guid) As Boolean

	End Interface
End Namespace
