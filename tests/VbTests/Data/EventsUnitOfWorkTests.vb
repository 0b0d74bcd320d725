Imports Models.Events
Imports Models.Events.Search
Imports Repositories.Events
Imports Xunit

Namespace DataTests
    ''' <summary>An event and its editors through 012's events unit of work on MariaDB.</summary>
    Public Class EventsUnitOfWorkTests
        ''' <summary>
        ''' Saves a private event and its Creator editor through one EventsUnitOfWork, whose Events
        ''' and Editors repositories are written by a single SaveChanges. It then searches through
        ''' new units of work: the creator's employment id finds the event with Source IsCreator,
        ''' and any other id finds nothing.
        ''' </summary>
        <Fact>
        Public Sub PrivateEventSavedWithItsCreatorIsFoundByTheCreatorOnly()
            Dim creator = Guid.NewGuid()
            Dim name = "Klausur " & Guid.NewGuid().ToString("N")
            Dim meeting As New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = name, .EventStart = #2031-11-03#, .EventEnd = #2031-11-04#,
                                             .Visibility = HumanResourcesEnums.Events.EventVisibilities.Private}
            Dim events As New EventsUnitOfWork(Contexts.ContextFactory)
            events.Events.Add(meeting)
            ' The editor's EmploymentUID is the only link between the event and the searching
            ' user; no business or visibility row is stored.
            events.Editors.Add(New EventEditor With {.AssignmentUID = Guid.NewGuid(), .EventUID = meeting.EventUID, .EmploymentUID = creator, .Function = HumanResourcesEnums.Events.Bearbeiterfunktionen.Creator})
            events.SaveChanges()

            ' 4 November is the event's last day, and the name carries a fresh N-format guid, so
            ' the search text matches this event alone.
            Dim search As New EventSearchParameters With {.Day = #2031-11-04#, .SearchText = name, .UserEmploymentId = creator}
            Dim found = New EventsUnitOfWork(Contexts.ContextFactory).Events.SearchEvents(search).Single()
            Assert.Equal(UserEmploymentEventSource.IsCreator, found.Source)
            ' Any other employment id must find nothing, because the event is private and has no
            ' other editor.
            search.UserEmploymentId = Guid.NewGuid()
            Assert.Empty(New EventsUnitOfWork(Contexts.ContextFactory).Events.SearchEvents(search))
        End Sub
    End Class
End Namespace
