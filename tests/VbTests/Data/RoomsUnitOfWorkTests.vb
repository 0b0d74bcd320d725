Imports Lorvator.DataModels.HumanResources
Imports Models.Events
Imports Models.Rooms
Imports Repositories.Rooms
Imports Xunit

Namespace DataTests
    ''' <summary>Rooms and reservations through 012's rooms unit of work on MariaDB.</summary>
    Public Class RoomsUnitOfWorkTests
        <Fact>
        Public Sub EventAndItsRoomReservationAreSavedTogether()
            ' The planner, the planner's employment and the hall are stored first because the
            ' reservation refers to them as creator, editor and room, and the names read back come
            ' from these rows.
            Dim planner As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Rita", .Name = "Saal", .Rufname = "Rita", .Kürzel = "RS"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = planner.MitarbeiterUID, .Von = #2030-01-01#}
            Dim hall As New Räume With {.RaumUID = Guid.NewGuid(), .Bezeichnung = "Festsaal", .Farbe = 9}
            Store(planner, employment, hall)
            Dim rooms As New RoomsUnitOfWork(Contexts.ContextFactory)
            Dim gala As New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = "Gala", .EventStart = #2031-09-05#, .EventEnd = #2031-09-05#}
            rooms.Events.Add(gala)
            rooms.RoomReservations.Add(New RoomReservation With {.Id = Guid.NewGuid(), .EventId = gala.EventUID, .Title = "Festsaal für die Gala",
                                                                  .From = #2031-09-05 18:00:00#, .Until = #2031-09-05 23:00:00#, .Persons = 80, .RoomId = hall.RaumUID,
                                                                  .CreatorId = employment.BeschäftigungUID, .EditorId = employment.BeschäftigungUID})
            ' This runs before SaveChanges, so the lookup is expected to include reservations that
            ' have only been added and are not yet stored.
            Assert.Single(rooms.RoomReservations.GetEventReservations(gala.EventUID))
            rooms.SaveChanges()

            ' A second unit of work reads from the database, so the event and the reservation must
            ' have been written by the one SaveChanges above.
            Dim again As New RoomsUnitOfWork(Contexts.ContextFactory)
            Assert.Equal("Gala", again.Events.GetEvent(gala.EventUID).Name)
            Dim reservation = again.RoomReservations.GetEventReservations(gala.EventUID).Single()
            ' The creator name is found by going from the creating employment to its employee, and
            ' the room name by going to the hall row. The employee's first name and call name hold
            ' the same value, so either one could supply it.
            Assert.Equal({"Festsaal für die Gala", "Rita", "Festsaal"}, {reservation.Title, reservation.CreatorName, reservation.RoomName})
        End Sub
    End Class
End Namespace
