Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Events
''' <summary>
''' Defines methods to access agenda top data.
''' </summary>
Public Interface IAgendaRepository

    ''' <summary>
    ''' No SaveChanges in this contract, so changes cannot be written through it alone. Tops are
    ''' read singly by id or per event.
    ''' </summary>
    Sub Add(ByVal top As AgendaTop)

    Sub Delete(ByVal top As AgendaTop)

    Sub MarkAsChanged(ByVal top As AgendaTop)

    Sub ClearChanges()

    ''' <summary>
    ''' Gets a agenda top.
    ''' </summary>
    ''' <param name="id">The top's unique identifier.</param>
    ''' <returns>Returns the found top.</returns>
    Function GetTop(ByVal id As Guid) As AgendaTop

    ''' <summary>
    ''' Gets all agenda tops for an event.
    ''' </summary>
    ''' <param name="eventId">The event's unique identifier.</param>
    ''' <returns>Returns the found tops.</returns>
    Function GetEventTops(ByVal eventId As Guid) As IList(Of AgendaTop)

End Interface
End Namespace
