Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Events
''' <summary>
''' Defines methods to access event map marker data.
''' </summary>
Public Interface IEventMapMarkersRepository

    ''' <summary>
    ''' No SaveChanges here. Markers are read per event and filtered by the given location ids.
    ''' </summary>
    Sub Add(ByVal marker As LocationAssignmentMapMarker)

    Sub Delete(ByVal marker As LocationAssignmentMapMarker)

    Sub MarkAsChanged(ByVal marker As LocationAssignmentMapMarker)

    Sub ClearChanges()

    ''' <summary>
    ''' Gets all map markers for an event.
    ''' </summary>
    ''' <param name="eventId">The event's unique identifier.</param>
    ''' <param name="locations">The locations to filter.</param>
    ''' <returns>Returns the found map markers.</returns>
    Function GetEventMarkers(ByVal eventId As Guid, ByVal locations As IEnumerable(Of Guid)) As IList(Of LocationAssignmentMapMarker)

End Interface
End Namespace
