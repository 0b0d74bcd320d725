' Keeps events that were added, changed or marked for deletion in memory, and combines them with
' events read from the store. Add, Delete and MarkAsChanged only update the three pending sets.
' The lookup methods check those sets first, or filter their store results against them, so
' callers see pending edits before they are persisted.
#If NET471 Then
Imports System.Data.Entity
#End If
Imports ExtensionMethods.Conversion
Imports ExtensionMethods.CollectionExtensions
Imports ExtensionMethods.NullableExtensionMethods
Imports ExtensionMethods.DataTypeExtensions
Imports Models.Events
Imports Models.Logistics.Transports
Imports Models.Management.SalesOffices
Imports Models.Management.Penalties
Imports Models.Personnel.Staff
Imports Models.Personnel.Employees
Imports Models.Personnel.Vehicles
Imports Models.Reporting
Imports Models.HumanResourcesDatabase
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Reporting.Rest
Imports Repositories.BaseRepository
Imports StringMethods

Namespace Events
<RepositoryComponent>
Partial Public Class EventsRepository
    Implements IEventsRepository, IDataComponent
    ''' <summary>
    ''' Creates the data context that store queries run against; the constructor requires it.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Loaded events with pending edits, including loaded events that are pending deletion.
    ''' </summary>
    Private _changedEvents As New HashSet(Of [Event])
    ''' <summary>
    ''' UIDs of loaded events marked for deletion, used to hide them from later lookups.
    ''' </summary>
    Private _deletedEvents As New HashSet(Of Guid)
    ''' <summary>
    ''' Events created in this session that are not yet in the store.
    ''' </summary>
    Private _newEvents As New HashSet(Of [Event])

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Fügt ein neues Ereignis, das neuangelegt wurde zum Repository hinzu
    ''' </summary>
    ''' <param name="event">Ein Ereignis.</param>
    Public Sub Add(ByVal [event] As [Event]) Implements IEventsRepository.Add
        ' Nothing and events already pending as new are ignored, so repeated calls have no further
        ' effect.
        If [event] IsNot Nothing AndAlso Not _newEvents.Contains([event]) Then _newEvents.Add([event])
    End Sub

    ''' <summary>
    ''' Markiert ein Ereignis als zu löschend.
    ''' </summary>
    ''' <param name="event">Das Ereignis.</param>
    Public Sub Delete(ByVal [event] As [Event]) Implements IEventsRepository.Delete
        If [event] IsNot Nothing AndAlso Not _deletedEvents.Contains([event].EventUID) Then
            ' An event that exists only in memory is dropped from the new set and leaves no
            ' deletion record, because the store never held it.
            If _newEvents.Contains([event]) Then
                _newEvents.Remove([event])
            Else
                ' Loaded events are recorded by UID for filtering and kept in the changed set.
                _deletedEvents.Add([event].EventUID)
                _changedEvents.Add([event])
            End If
        End If
    End Sub

    Public Sub MarkAsChanged(ByVal [event] As [Event]) Implements IEventsRepository.MarkAsChanged
        ' New events are skipped because the new set already tracks them.
        If [event] IsNot Nothing AndAlso Not _newEvents.Contains([event]) AndAlso Not _changedEvents.Contains([event]) Then _changedEvents.Add([event])
    End Sub

    Public Function GetEvent(ByVal id As Guid) As [Event] Implements IEventsRepository.GetEvent
        ' Checks the new set, then the changed set, and queries the store only when neither holds
        ' the UID. A loaded event marked for deletion is still found through the changed set.
        Return If(_newEvents.FirstOrDefault(Function(x) x.EventUID = id),
                  If(_changedEvents.FirstOrDefault(Function(x) x.EventUID = id),
                     GetEvents(Function(x) x.EventUID = id).FirstOrDefault()))
    End Function

    Public Function GetEvent(ByVal context As Entities, ByVal id As Guid) As [Event]
        ' Same lookup order as the parameterless overload, but the store query uses the supplied
        ' context.
        Return If(_newEvents.FirstOrDefault(Function(x) x.EventUID = id),
                  If(_changedEvents.FirstOrDefault(Function(x) x.EventUID = id),
                     GetEvents(context, Function(x) x.EventUID = id).FirstOrDefault()))
    End Function

    Public Function GetListEvent(ByVal id As Guid) As ListEvent Implements IEventsRepository.GetListEvent
        Return GetListEvents(Function(x) x.EventUID = id).FirstOrDefault()
    End Function

    Public Function GetCustomerContactEvents(ByVal contactId As Guid) As IList(Of ListEvent) Implements IEventsRepository.GetCustomerContactEvents
        ' Matches an event when the contact is in either contact slot or is the contact of at
        ' least one of its functions.
        Return GetListEvents(Function(x) x.Ansprechpartner1UID.Value = contactId OrElse
                                         x.Ansprechpartner2UID.Value = contactId OrElse
                                         x.EventFunctions.Where(Function(fun) fun.AnsprechpartnerUID.Value = contactId).Count() > 0)
    End Function

    ''' <summary>
    ''' Gibt eine Liste von Events zurück.
    ''' </summary>
    ''' <param name="ids">Auflistung von Identifiern.</param>
    ''' <returns>Eine Liste von Ereignissen.</returns>
    Public Function GetEvents(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of [Event]) Implements IEventsRepository.GetEvents
        ' Removes results whose UID is marked for deletion, even though the store still holds
        ' them.
        Return Me.GetEvents(Function(x) ids.Contains(x.EventUID)).Where(Function(x) Not _deletedEvents.Contains(x.EventUID)).ToList()
    End Function

    Public Function GetListEvents(ByVal ids As IEnumerable(Of Guid)) As IList(Of ListEvent) Implements IEventsRepository.GetListEvents
        ' A Nothing or empty ID list returns an empty array without querying the store.
        Return If(ids Is Nothing OrElse ids.Count = 0, New ListEvent() {},
                  Me.GetListEvents(Function(x) ids.Contains(x.EventUID)))
    End Function

    Public Function GetSubEvents(ByVal id As Guid) As IList(Of [Event]) Implements IEventsRepository.GetSubEvents
        Dim changedOrDeletedIds = _changedEvents.Select(Function(x) x.EventUID).Union(_deletedEvents)
        ' Leaves out stored rows that have pending changes, so a stale stored RootUID cannot
        ' return an event that was moved away in memory.
        Dim result = GetEvents(Function(x) Not changedOrDeletedIds.Contains(x.EventUID) AndAlso x.RootUID IsNot Nothing AndAlso x.RootUID.Value = id)
        ' Adds in-memory new and changed events under this root. For example, a changed event now
        ' pointing at id appears once, from this step.
        result.AddRange(_newEvents.Union(_changedEvents).Where(Function(x) Not _deletedEvents.Contains(x.EventUID) AndAlso x.RootUID IsNot Nothing AndAlso x.RootUID.Value = id))
        Return result
    End Function

End Class
End Namespace
