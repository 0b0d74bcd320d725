Imports Lorvator.DataModels.HumanResources
Imports Repositories.ServiceTrips
Imports Xunit

Namespace DataTests
    ''' <summary>A service trip's participants through 012's repository on MariaDB.</summary>
    Public Class ServiceTripParticipantsOnMariaDbTests
        <Fact>
        Public Sub TripParticipantCarriesTheNameAndPhotoOfItsEmployment()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Olaf"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Dim tripId = Guid.NewGuid()
            ' The photo is keyed by the employee and the participant by the employment, so the
            ' participant's icon is found by going from its employment to the employee's small
            ' photo.
            Store(employee, employment, New ADR_Fotos With {.MitarbeiterUID = employee.MitarbeiterUID, .FotoKlein = {1, 2}},
                  New DienstfahrtTeilnehmer With {.TeilnehmerUID = Guid.NewGuid(), .FahrtUID = tripId, .BeschäftigungUID = employment.BeschäftigungUID})

            ' No trip row is stored. Participants are found by the trip id alone, and Single
            ' requires exactly one.
            Dim participant = New ServiceTripParticipantsRepository(Contexts.ContextFactory).GetTripParticipants(tripId).Single()
            ' The employment name is the employee's call name, and the icon holds the same bytes
            ' as the small photo.
            Assert.Equal("Olaf", participant.EmploymentName)
            Assert.Equal(New Byte() {1, 2}, participant.EmploymentIcon)
        End Sub
    End Class
End Namespace
