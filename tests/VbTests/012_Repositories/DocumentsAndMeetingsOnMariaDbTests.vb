Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>
    ''' Attachments and a meeting's reserved resources on the suite's MariaDB (services/10-mariadb.sh,
    ''' 20-schema.sh); each test removes the rows it makes.
    ''' </summary>
    Public Class DocumentsAndMeetingsOnMariaDbTests
        Private Shared ReadOnly ContextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())

        <Fact>
        Public Sub AnAttachmentIsSavedFoundByItsLinkAndDeleted()
            Dim linkId = Guid.NewGuid()
            Dim attachments As New Documents.AttachmentsRepository(ContextFactory)
            Dim document As New Models.Documents.Document With {.Id = Guid.NewGuid(), .LinkType = AnhangLinkTypen.KundeProjekt, .LinkUID = linkId, .Name = "Angebot", .Filename = "angebot.pdf", .CreatedAt = #2031-03-03#}
            attachments.Add(document)
            attachments.SaveChanges()

            Dim again As New Documents.AttachmentsRepository(ContextFactory)
            Dim found = again.GetAttachments(AnhangLinkTypen.KundeProjekt, linkId, Sichtbarkeitslevel.Jeder).Single()
            Assert.Equal("Angebot", found.Name)
            Assert.Equal("angebot.pdf", again.GetAttachment(document.Id).Filename)
            Assert.Empty(again.GetAttachments(AnhangLinkTypen.Beschäftigungen, linkId, Sichtbarkeitslevel.Jeder))

            again.Delete(found)
            ' A pending deletion already hides the stored row before it is saved.
            Assert.Empty(again.GetAttachments({document.Id}))
            again.SaveChanges()
            Assert.Empty(New Documents.AttachmentsRepository(ContextFactory).GetAttachments({document.Id}))
        End Sub

        <Fact>
        Public Sub AMeetingListsTheResourcesOfItsReservationsButNotOfCancelledOnes()
            Dim meetingId = Guid.NewGuid()
            Dim beamer As New Ressourcen With {.RessourceUID = Guid.NewGuid(), .Bezeichnung = "Beamer", .TypUID = Guid.NewGuid(), .BetriebUID = Guid.NewGuid()}
            Dim kept As New Reservierungen With {.ReservierungUID = Guid.NewGuid(), .TerminUID = meetingId, .Bezeichnung = "Runde", .Start = #2031-03-03 9:00#, .Ende = #2031-03-03 10:00#}
            Dim cancelled As New Reservierungen With {.ReservierungUID = Guid.NewGuid(), .TerminUID = meetingId, .Bezeichnung = "Alt", .Start = #2031-03-03 9:00#, .Ende = #2031-03-03 10:00#, .Storniert = True}
            Dim rows As Object() = {beamer, kept, cancelled,
                New ReservierteRessourcen With {.EntleihungsUID = Guid.NewGuid(), .ReservierungUID = kept.ReservierungUID, .RessourceUID = beamer.RessourceUID, .Anzahl = 2},
                New ReservierteRessourcen With {.EntleihungsUID = Guid.NewGuid(), .ReservierungUID = cancelled.ReservierungUID, .RessourceUID = beamer.RessourceUID, .Anzahl = 5}}
            Using context = ContextFactory()
                For Each row In rows
                    context.Set(row.GetType()).Add(row)
                Next
                context.SaveChanges()
            End Using
            Try
                Dim reserved = New MeetingManagement.MeetingReservationsRepository(ContextFactory).GetReservations(meetingId).Single()
                Assert.Equal("Beamer", reserved.Name)
                Assert.Equal(2, reserved.ReservedObjects)
                Assert.Equal(beamer.RessourceUID, reserved.ResourceUID)
            Finally
                Using context = ContextFactory()
                    For Each row In rows
                        context.Entry(row).State = Data.Entity.EntityState.Deleted
                    Next
                    context.SaveChanges()
                End Using
            End Try
        End Sub
    End Class
End Namespace
