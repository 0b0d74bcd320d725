' Searches for an event around an optional base day; a component interface supplies the search
' command.
Imports Models.Events.Search

Namespace EventManagement.Commands
	Public Interface ISearchEventCommand


		Function SearchEvent(Optional baseDay? As Date = Nothing) As SearchEventResult
	End Interface

	Public Interface ISearchEventCommandComponent
		Function GetSearchEventCommand() As ISearchEventCommand
	End Interface
End Namespace
