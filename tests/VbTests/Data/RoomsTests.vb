Imports Models.Rooms
Imports Repositories.Rooms
Imports Xunit

Namespace DataTests
    ''' <summary>Rooms and reservations on MariaDB.</summary>
    Public Class RoomsTests
        <Fact>
        Public Sub RoomIsSavedWithItsConditionsInOneContext()
            Dim rooms As New RoomsRepository(Contexts.ContextFactory)
            Dim conditions As New RoomConditionsRepository(Contexts.ContextFactory)
            Dim room As New Room With {.Id = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = "Seminarraum", .Shortname = "SR"}
            rooms.Add(room)
            conditions.Add(New RoomCondition With {.Id = Guid.NewGuid(), .RoomId = room.Id, .DefaultPrice = 120.0F, .MinimumPersons = 4, .MaximumPersons = 20, .ValidFrom = #2030-01-01#})
            Save(Sub(context)
                     rooms.SaveChanges(context)
                     conditions.SaveChanges(context)
                 End Sub)

            Dim againRooms As New RoomsRepository(Contexts.ContextFactory)
            Dim againConditions As New RoomConditionsRepository(Contexts.ContextFactory)
            Dim loadedRoom = againRooms.GetBusinessRooms(room.BusinessId).Single()
            Dim loaded = againConditions.GetRoomConditions(room.Id).Single()
            Assert.Equal(120.0F, loaded.DefaultPrice)
            Assert.Equal(20, loaded.MaximumPersons)

            againRooms.Delete(loadedRoom)
            againConditions.Delete(loaded)
            Save(Sub(context)
                     againRooms.SaveChanges(context)
                     againConditions.SaveChanges(context)
                 End Sub)
            Assert.Empty(New RoomsRepository(Contexts.ContextFactory).GetBusinessRooms(room.BusinessId))
            Assert.Empty(New RoomConditionsRepository(Contexts.ContextFactory).GetRoomConditions(room.Id))
        End Sub
    End Class
End Namespace
