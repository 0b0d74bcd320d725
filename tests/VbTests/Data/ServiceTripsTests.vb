Imports Models.ServiceTrips
Imports Repositories.ServiceTrips
Imports Xunit

Namespace DataTests
    ''' <summary>Service trips of a meeting through 012's service trip unit of work on MariaDB.</summary>
    Public Class ServiceTripsTests
        <Fact>
        Public Sub TripOfAMeetingIsSavedAndFoundByItsMeeting()
            Dim meetingId = Guid.NewGuid()
            Dim trips As New ServiceTripUnitOfWork(Contexts.ContextFactory)
            ' The trip is linked to the meeting only through link type and link id, and no meeting
            ' row exists.
            trips.ServiceTrips.Add(New ServiceTrip With {.TripUID = Guid.NewGuid(), .Name = "Fahrt zum Kunden", .ShortName = "FK", .LinkTyp = HumanResourcesEnums.DienstfahrtLinkTypen.Meeting, .LinkUID = meetingId,
                                                         .StartPlace = "Hamburg", .DestinationPlace = "Lübeck", .StartTimePlan = #2031-10-01 08:00:00#, .DestinationTimePlan = #2031-10-01 09:15:00#, .PlannedDistance = 67})
            trips.SaveChanges()

            ' A fresh unit of work reads from the database, and the lookup needs both the link
            ' type and the meeting id.
            Dim found = New ServiceTripUnitOfWork(Contexts.ContextFactory).ServiceTrips.GetServiceTrips(HumanResourcesEnums.DienstfahrtLinkTypen.Meeting, meetingId).Single()
            Assert.Equal({"Fahrt zum Kunden", "Lübeck"}, {found.Name, found.DestinationPlace})
            ' The distance is given as the integer 67 and read back as the Single 67.0.
            Assert.Equal(67.0F, found.PlannedDistance)
        End Sub
    End Class
End Namespace
