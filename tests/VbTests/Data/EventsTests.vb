Imports Models.Events
Imports Repositories.Events
Imports Xunit

Namespace DataTests
    ''' <summary>Events and meetings on MariaDB.</summary>
    Public Class EventsTests
        <Fact>
        Public Sub AgendaItemMovedToAnotherEventLeavesTheFirst()
            Dim firstEvent = Guid.NewGuid(), secondEvent = Guid.NewGuid()
            Dim agenda As New AgendaRepository(Contexts.ContextFactory)
            Dim top As New AgendaTop With {.AgendaTopUID = Guid.NewGuid(), .EventUID = firstEvent, .Id = 1, .Name = "Begrüßung", .CreatedAt = #2030-05-04 10:00:00#, .CreatorUID = Guid.NewGuid(), .Start = #2030-05-06 09:00:00#, .End = #2030-05-06 09:15:00#}
            agenda.Add(top)
            Save(AddressOf agenda.SaveChanges)

            Dim again As New AgendaRepository(Contexts.ContextFactory)
            Dim loaded = again.GetEventTops(firstEvent).Single()
            Assert.Equal("Begrüßung", loaded.Name)
            Assert.Equal(#2030-05-06 09:15:00#, loaded.End.Value)
            loaded.EventUID = secondEvent
            again.MarkAsChanged(loaded)
            Assert.Empty(again.GetEventTops(firstEvent))
            Save(AddressOf again.SaveChanges)

            Dim afterwards As New AgendaRepository(Contexts.ContextFactory)
            Assert.Empty(afterwards.GetEventTops(firstEvent))
            Dim moved = afterwards.GetEventTops(secondEvent).Single()
            afterwards.Delete(moved)
            Save(AddressOf afterwards.SaveChanges)
            Assert.Null(New AgendaRepository(Contexts.ContextFactory).GetTop(top.AgendaTopUID))
        End Sub
    End Class
End Namespace
