Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Events
''' <summary>
''' Defines methods to access event required resources.
''' </summary>
Public Interface IEventDemandsRepository

    ''' <summary>
    ''' No Add here. Demands are only deleted or changed.
    ''' </summary>
    Sub Delete(ByVal demand As Demand)

    Sub MarkAsChanged(ByVal demand As Demand)

    Sub ClearChanges()

    ''' <summary>
    ''' Gets all required resources for an event.
    ''' </summary>
    ''' <param name="eventId">The event's unique identifier.</param>
    ''' <returns>Returns the found required resources.</returns>
    Function GetDemands(ByVal eventId As Guid) As IList(Of Demand)

    ''' <summary>
    ''' Reads by plan ids instead of by event.
    ''' </summary>
    Function GetPlanDemands(ByVal planIds As IEnumerable(Of Guid)) As IList(Of Demand)

End Interface
End Namespace
