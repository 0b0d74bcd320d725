' Sends and receives event-module notices: saved events with changed and new ids, a change of the
' selected event and saved target allocations. It is disposable, so its owner must dispose it.
Namespace EventManagement
	Public Interface IEventMessagesClient
		Inherits IDisposable

		Event EventsSaved(changedEvents As IEnumerable(Of Guid), newEvents As IEnumerable(Of Guid))

		Event SelectedEventChanged(eventId As Guid)
		Event TargetAllocationsSaved()


		Sub SendSelectedEventChanged(eventId As Guid)


		Sub SendEventsSaved(changedEvents As IEnumerable(Of Guid), newEvents As IEnumerable(Of Guid))


		Sub SendSelectedEmploymentChanged(employmentId As Guid)
	End Interface

End Namespace
