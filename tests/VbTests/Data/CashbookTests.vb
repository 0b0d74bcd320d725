Imports Lorvator.DataModels.HumanResources
Imports Models.Cashbook
Imports Models.Repositories
Imports Repositories.Cashbook
Imports Xunit

Namespace DataTests
    ''' <summary>Cashbook bookings on MariaDB.</summary>
    Public Class CashbookTests
        ''' <summary>
        ''' A template must show its account's name and number and keep later edits and deletion.
        ''' </summary>
        <Fact>
        Public Sub BookingTemplateCarriesItsAccountAndKeepsItsEdit()
            ' A fresh account id keeps this test's rows apart from other data; the number and name
            ' are checked after the reload.
            Dim account As New Konten With {.BuchungskontoUID = Guid.NewGuid(), .KontoNr = 4711, .Bezeichnung = "Porto", .Kürzel = "PO"}
            ' The account is stored first so the template can refer to its id.
            Store(account)
            Dim setId = Guid.NewGuid()
            ' All template lookups in this test are filtered by this fresh set id.
            Dim ofSet As New Query(Of BookingTemplate)(Function(t) t.SetUID = setId)
            Dim templates As New BookingTemplatesRepository(Contexts.ContextFactory)
            ' Sets only the account id; the account's name and number are not given to the
            ' template.
            Dim template As New BookingTemplate With {.TemplateUID = Guid.NewGuid(), .SetUID = setId, .AccountUID = account.BuchungskontoUID, .BookingText = "Briefmarken", .Expenses = 8.5F}
            templates.Add(template)
            templates.SaveChanges()
            Try
                ' A second repository reads the template back instead of reusing the object that
                ' was added.
                Dim again As New BookingTemplatesRepository(Contexts.ContextFactory)
                Dim loaded = again.GetTemplates(ofSet).Single()
                ' AccountName and AccountNumber are filled from the linked account.
                Assert.Equal("Porto", loaded.AccountName)
                Assert.Equal(4711, loaded.AccountNumber)
                loaded.BookingText = "Paketmarken"
                ' MarkAsChanged comes before SaveChanges so that the edit of the loaded object is
                ' written.
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                Assert.Equal("Paketmarken", New BookingTemplatesRepository(Contexts.ContextFactory).GetTemplates(ofSet).Single().BookingText)

                ' Delete on the repository that loaded the template, then a save; a fresh
                ' repository must then find nothing for the set.
                again.Delete(loaded)
                again.SaveChanges()
                Assert.Empty(New BookingTemplatesRepository(Contexts.ContextFactory).GetTemplates(ofSet))
            Finally
                ' Template rows are removed by the set id, then the account, even when an
                ' assertion fails.
                RemoveRows(Function(c) c.BuchungsvorlagenElementeSet, Function(x) x.VorlageUID = setId)
                RemoveRows(Function(c) c.KontenSet, Function(x) x.BuchungskontoUID = account.BuchungskontoUID)
            End Try
        End Sub

        <Fact>
        Public Sub BookingKeepsItsExpenseSideWhenTheAmountChangesTwice()
            ' A booking that starts on the expense side with one unit.
            Dim booking As New Booking With {.Amount = 1, .Expenses = 12}
            booking.Amount = 3
            booking.Amount = 4
            ' Factor carries the amount with a negative sign on the expense side: four units give
            ' −4.
            Assert.Equal(-4.0F, booking.Factor)
            Assert.Equal(16.0F, booking.Expenses)
            ' After two amount changes, the booking still has no income.
            Assert.Equal(0.0F, booking.Income)
        End Sub

        <Fact>
        Public Sub ABookingKeepsItsCustomerWhenItIsEdited()
            Dim customerId = Guid.NewGuid()
            Dim bookings As New BookingsRepository(Contexts.ContextFactory)
            ' Fresh ids for the booking, money account and account; the customer id is the value
            ' under test.
            Dim booking As New Booking With {.BookingUID = Guid.NewGuid(), .MoneyAccountUID = Guid.NewGuid(), .Day = #2030-02-04#, .BookingText = "Miete", .CustomerUID = customerId, .AccountUID = Guid.NewGuid()}
            bookings.Add(booking)
            bookings.SaveChanges()
            Try
                Dim again As New BookingsRepository(Contexts.ContextFactory)
                ' Loaded by id through a second repository, then only the text is changed.
                Dim loaded = again.GetBooking(booking.BookingUID)
                loaded.BookingText = "Pacht"
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                ' A fresh repository still finds the same customer id after the edit was saved.
                Assert.Equal(customerId, New BookingsRepository(Contexts.ContextFactory).GetBooking(booking.BookingUID).CustomerUID)
            Finally
                ' Removes the booking row even when an assertion fails.
                RemoveRows(Function(c) c.BuchungenSet, Function(x) x.BuchungUID = booking.BookingUID)
            End Try
        End Sub

        <Fact>
        Public Sub BookingsOfADayAndAccountAreSavedChangedAndCancelled()
            ' A fresh money account, so the day query for it can find only this booking.
            Dim moneyAccount = Guid.NewGuid()
            Dim bookings As New BookingsRepository(Contexts.ContextFactory)
            Dim booking As New Booking With {.BookingUID = Guid.NewGuid(), .MoneyAccountUID = moneyAccount, .Day = #2030-02-03#, .BookingText = "Porto", .Expenses = 8.5F, .AccountUID = Guid.NewGuid()}
            bookings.Add(booking)
            bookings.SaveChanges()
            Try
                Dim again As New BookingsRepository(Contexts.ContextFactory)
                ' Looks up by day and a list of money accounts; Single fails if the booking is
                ' missing or appears twice.
                Dim loaded = again.GetDayBookings(#2030-02-03#, {moneyAccount}).Single()
                Assert.Equal(8.5F, loaded.Expenses)
                loaded.BookingText = "Paketporto"
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                Assert.Equal("Paketporto", New BookingsRepository(Contexts.ContextFactory).GetBooking(booking.BookingUID).BookingText)

                ' Cancelling sets the IsDeleted flag and saves it as a change, not through Delete.
                loaded.IsDeleted = True
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                ' Cancelled bookings are left out of the day query.
                Assert.Empty(New BookingsRepository(Contexts.ContextFactory).GetDayBookings(#2030-02-03#, {moneyAccount}))
            Finally
                ' The flagged row is removed by its money account id, even when an assertion
                ' fails.
                RemoveRows(Function(c) c.BuchungenSet, Function(x) x.GeldKontoUID = moneyAccount)
            End Try
        End Sub
    End Class
End Namespace
