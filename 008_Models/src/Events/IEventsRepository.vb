Imports ExtensionMethods
Imports Models.Events.Search
Imports HumanResourcesEnums
Imports System.Collections.Generic

Namespace Events
    ''' <summary>
    ''' Repository for events. Add, Delete and MarkAsChanged only record changes.
    ''' </summary>
    Public Interface IEventsRepository
        Inherits IRepository

        ''' <summary>
        ''' [event] is bracketed because Event is a keyword in Visual Basic. The same holds for the
        ''' [Event] type.
        ''' </summary>
        Sub Add(ByVal [event] As [Event])
        Sub Delete(ByVal [event] As [Event])
        ''' <summary>
        ''' Call this after editing a loaded event so the edit becomes part of the recorded changes.
        ''' </summary>
        Sub MarkAsChanged(ByVal [event] As [Event])
        ''' <summary>
        ''' Discards changes recorded through this repository that have not been saved.
        ''' </summary>
        Sub ClearChanges()
        Sub SaveChanges()

        ''' <summary>
        ''' The Event (Model) for the given Id
        ''' </summary>
        ''' <param name="id"></param>
        Function GetEvent(ByVal id As Guid) As [Event]

        ''' <summary>
        ''' Liefert ein ListEvent (Lite-Model) zu der gegebenen Id
        ''' </summary>
        Function GetListEvent(ByVal id As Guid) As ListEvent
        ''' <summary>
        ''' Liefert alle Events (Model) zu den gegebenen Ids
        ''' </summary>
        Function GetEvents(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of [Event])

        ''' <summary>
        ''' Liefert alle Events (ListEvent) zu den gegebenen Ids
        ''' </summary>
        Function GetListEvents(ByVal ids As IEnumerable(Of Guid)) As IList(Of ListEvent)

        ''' <summary>
        ''' Alle Events, an denen ein Kundenkontakt ein Teilnehmer ist.
        ''' Analog Alle Meetings
        ''' </summary>
        Function GetCustomerContactEvents(ByVal contactId As Guid) As IList(Of ListEvent)

        ''' <summary>
        ''' Liefert alle Events (Model) in einem Zeitabschnitt einschließlich aller Veranstaltungen in Vorbereitung.
        ''' </summary>
        Function GetEvents(startDate As Date, endDate As Date, Optional includePreparing As Boolean = True) As IList(Of [Event])

        ''' <summary>
        ''' List of Events with given filter (Lite-Model). Only those, who are planned/confirmed (not preparing)
        ''' </summary>
        ''' <param name="category">Id of Category
        ''' If null, all events are returned.
        ''' </param>
        ''' <param name="group">Id of Group
        ''' If null, all events are returned.
        ''' </param>
        Function GetEvents(startDate As Date, endDate As Date, category As Guid?, [group] As Guid?, onlyTemplates As Boolean) As IList(Of ListEvent)

        ''' <summary>
        ''' List of Events with given filter (Lite-Model). Only those, who
        ''' are planned or confirmed (not preparing)
        ''' </summary>
        ''' <param name="startDate">Start date</param>
        ''' <param name="endDate">End date</param>
        ''' <param name="states">List of Ids of States
        ''' If empty, all events are returned.
        ''' </param>
        ''' <param name="categories">List of Ids of Categories
        ''' If empty, all events are returned.
        ''' </param>
        ''' <param name="groups">List of Ids of Groups
        ''' If empty, all events are returned.
        ''' </param>
        Function GetEvents(startDate As Date, endDate As Date, states As IEnumerable(Of Guid), categories As IEnumerable(Of Guid), groups As IEnumerable(Of Guid)) As IList(Of ListEvent)


        ''' <summary>
        ''' Gibt eine Liste der von search betroffenen Events (Lite-Model) zurück.
        ''' </summary>
        ''' <param name="search">Die zu suchende Zeichenkette.</param>
        ''' <returns>Die gefundenen Veranstaltungen.</returns>
        Function GetEvents(search As String) As IList(Of ListEvent)

        ''' <summary>
        ''' Liefert alle direkt untergeordneten Veranstaltungen (Model) der angegebenen Veranstaltung ID
        ''' </summary>
        ''' <param name="id">ID </param>
        ''' <returns>Liste der untergeordneten Veranstaltungen</returns>
        Function GetSubEvents(ByVal id As Guid) As IList(Of [Event])

        ''' <summary>
        ''' Searches through a parameter object. The result is SearchEventResult rows, not Event or
        ''' ListEvent models.
        ''' </summary>
        Function SearchEvents(ByVal parameters As EventSearchParameters) As IList(Of SearchEventResult)

        ''' <summary>
        ''' Returns the templates of the given businesses as full Event models. The filtered
        ''' GetEvents overload with onlyTemplates returns ListEvent items instead.
        ''' </summary>
        Function GetTemplates(businessIds As IEnumerable(Of Guid)) As IList(Of [Event])

    End Interface
End Namespace
