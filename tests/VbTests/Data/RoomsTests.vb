Imports Models.Rooms
Imports Repositories.Rooms
Imports Xunit

Namespace DataTests
    ''' <summary>Rooms and reservations on MariaDB.</summary>
    Public Class RoomsTests
        <Fact>
        Public Sub ReservedRoomsHoldTheReservationsOfTheirDays()
            ' The room and the business share the same business id, and the reservation points at
            ' the room.
            Dim room As New Lorvator.DataModels.HumanResources.Räume With {.RaumUID = Guid.NewGuid(), .BetriebUID = Guid.NewGuid(), .Bezeichnung = "Saal"}
            Dim reservation As New Lorvator.DataModels.HumanResources.Raumreservierungen With {.ReservierungUID = Guid.NewGuid(), .RaumUID = room.RaumUID, .Beginn = #2031-03-04 10:00#, .Ende = #2031-03-04 12:00#, .ErstelltAm = Date.Now}
            Dim business As New Lorvator.DataModels.HumanResources.FST_Betriebe With {.BetriebUID = room.BetriebUID, .Bezeichnung = "Hof"}
            Store(business, room, reservation)
            Try
                ' The 11:00 to 11:30 query window lies inside the 10:00 to 12:00 reservation on
                ' the same day, so the room counts as reserved. Single requires exactly one
                ' reserved room for the one business id passed.
                Dim reserved = New ReservedRoomsRepository(Contexts.ContextFactory).GetReservedRooms(#2031-03-04 11:00#, #2031-03-04 11:30#, {room.BetriebUID}).Single()
                Assert.Equal({reservation.ReservierungUID}, reserved.Reservations.Select(Function(r) r.Id))
            Finally
                ' Child rows are deleted before the rows they point to: reservations first, then
                ' the room, then the business.
                RemoveRows(Function(c) c.RaumreservierungenSet, Function(x) x.RaumUID = room.RaumUID)
                RemoveRows(Function(c) c.RäumeSet, Function(x) x.RaumUID = room.RaumUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = room.BetriebUID)
            End Try
        End Sub

        <Fact>
        Public Sub RoomIsSavedWithItsConditionsInOneContext()
            ' Each repository tracks its own additions. Save passes one context to the lambda, and
            ' both SaveChanges calls receive that same context.
            Dim rooms As New RoomsRepository(Contexts.ContextFactory)
            Dim conditions As New RoomConditionsRepository(Contexts.ContextFactory)
            Dim room As New Room With {.Id = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = "Seminarraum", .Shortname = "SR"}
            rooms.Add(room)
            conditions.Add(New RoomCondition With {.Id = Guid.NewGuid(), .RoomId = room.Id, .DefaultPrice = 120.0F, .MinimumPersons = 4, .MaximumPersons = 20, .ValidFrom = #2030-01-01#})
            Save(Sub(context)
                     rooms.SaveChanges(context)
                     conditions.SaveChanges(context)
                 End Sub)

            ' New repository instances read the stored rows back, so the assertions check the
            ' database and not the objects added above.
            Dim againRooms As New RoomsRepository(Contexts.ContextFactory)
            Dim againConditions As New RoomConditionsRepository(Contexts.ContextFactory)
            Dim loadedRoom = againRooms.GetBusinessRooms(room.BusinessId).Single()
            Dim loaded = againConditions.GetRoomConditions(room.Id).Single()
            ' The price is a Single literal and is compared exactly; 120 has an exact binary form,
            ' so the round trip keeps it unchanged.
            Assert.Equal(120.0F, loaded.DefaultPrice)
            Assert.Equal(20, loaded.MaximumPersons)

            ' The deletions are made on the instances the second pair of repositories loaded and,
            ' like the insertions, are written through one shared context.
            againRooms.Delete(loadedRoom)
            againConditions.Delete(loaded)
            Save(Sub(context)
                     againRooms.SaveChanges(context)
                     againConditions.SaveChanges(context)
                 End Sub)
            ' Fresh repositories confirm that both the room and its condition rows are gone.
            Assert.Empty(New RoomsRepository(Contexts.ContextFactory).GetBusinessRooms(room.BusinessId))
            Assert.Empty(New RoomConditionsRepository(Contexts.ContextFactory).GetRoomConditions(room.Id))
        End Sub
    End Class
End Namespace
