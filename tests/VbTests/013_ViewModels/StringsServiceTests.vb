Imports ViewModels.Services
Imports Xunit

Public Class StringsServiceTests

    <Fact>
    Public Sub GermanStringsService_GivesTheGermanTexts()
        Dim strings As IViewModelStringsService = New GermanStringsService()
        Assert.Equal("Fehler beim Laden der Buchungskonten", strings.ErrorLoadingBookingAccounts)
        ' With False as the argument, this is the expected wording.
        Assert.Equal("Unter den Teilnehmern ist keine Leiter vorhanden, dies ist nicht möglich! Bitte weisen sie einen Leiter zu!", strings.ErrorHasNoLeader(False))
        Assert.Equal("Abrechnungswert hat sich auf 0 geändert (Mai)", strings.BookingHasBeenNullified("Mai"))
        ' Each document name is followed by a line break, including the last.
        Assert.Equal("Folgende Dokumente konnten nicht gespeichert werden:" & Environment.NewLine & "a.pdf" & Environment.NewLine,
                     strings.FollowingDocumentsCouldNotBeSaved({"a.pdf"}))
    End Sub

End Class
