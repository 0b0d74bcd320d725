Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Events
''' <summary>
''' Defines methods to access editor data.
''' </summary>
Public Interface IEditorsRepository

    ''' <summary>
    ''' No SaveChanges and no single-editor getter. Editors are read per event.
    ''' </summary>
    Sub Add(ByVal editor As EventEditor)

    Sub Delete(ByVal editor As EventEditor)

    Sub MarkAsChanged(ByVal editor As EventEditor)

    Sub ClearChanges()

    ''' <summary>
    ''' Gets all editors for an event.
    ''' </summary>
    ''' <param name="eventId">The event's unique identifier.</param>
    ''' <returns>Returns the found editors.</returns>
    Function GetEventEditors(ByVal eventId As Guid) As IList(Of EventEditor)

End Interface
End Namespace
