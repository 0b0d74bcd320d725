Imports Models.Settlements
Imports Repositories.Settlements
Imports Xunit

Namespace DataTests
    ''' <summary>Settlements on MariaDB.</summary>
    Public Class SettlementsTests
        ''' <summary>
        ''' Deleting cancels the model instead of removing it: it drops out of GetAll, but GetAll
        ''' with showDeleted returns it with Storno set and its booking account still attached.
        ''' </summary>
        <Fact>
        Public Sub DeletedSettlementModelIsCancelledWithItsAccounts()
            Dim account = Guid.NewGuid()
            Dim models As New SettlementModelsRepository(Contexts.ContextFactory)
            Dim model As New SettlementModel With {.SettlementModelUID = Guid.NewGuid(), .NameLong = "Nachtzuschlag", .NameShort = "NZ", .Valuefactor = 1.25F}
            model.BookingAccounts.Add(account)
            models.Add(model)
            Save(AddressOf models.SaveChanges)
            ' The Finally removes this model's rows even when an assertion fails, so no cancelled
            ' model is left behind.
            Try
                Dim again As New SettlementModelsRepository(Contexts.ContextFactory)
                Dim loaded = again.GetAll().Single(Function(m) m.SettlementModelUID = model.SettlementModelUID)
                Assert.Equal(1.25F, loaded.Valuefactor)
                ' The single account added before saving is read back as the model's only booking
                ' account.
                Assert.Equal({account}, loaded.BookingAccounts)
                ' Delete is given the reloaded model, then saved through the same repository that
                ' loaded it.
                again.Delete(loaded)
                Save(AddressOf again.SaveChanges)

                Dim afterwards As New SettlementModelsRepository(Contexts.ContextFactory)
                Assert.DoesNotContain(afterwards.GetAll(), Function(m) m.SettlementModelUID = model.SettlementModelUID)
                ' Only showDeleted:=True brings the cancelled model back, and it is found by its
                ' UID.
                Dim cancelled = afterwards.GetAll(showDeleted:=True).Single(Function(m) m.SettlementModelUID = model.SettlementModelUID)
                Assert.True(cancelled.Storno)
                Assert.Equal({account}, cancelled.BookingAccounts)
            Finally
                ' The account rows go first, as they point at the model through ModellUID.
                RemoveRows(Function(c) c.FST_Abrechnungsmodelle_KontenSet, Function(x) x.ModellUID = model.SettlementModelUID)
                RemoveRows(Function(c) c.FST_AbrechnungsmodelleSet, Function(x) x.AbrechnungsmodellUID = model.SettlementModelUID)
            End Try
        End Sub

        ''' <summary>
        ''' An edit that is marked as changed but not saved must survive a reload: the second
        ''' GetCalculationsAsync returns the edited calculation with its new value and keeps the
        ''' model's other calculation.
        ''' </summary>
        <Fact>
        Public Sub ReloadAfterAnUnsavedEditKeepsEveryCalculationOfTheModel()
            Dim model = Guid.NewGuid()
            ' Two calculations of one model, told apart by SortId 1 and 2.
            Store(New Lorvator.DataModels.HumanResources.FST_Abrechnungsmodelle_Abschlussberechnungen With {.BerechnungUID = Guid.NewGuid(), .ModellUID = model, .Wert = 2, .SortId = 1},
                  New Lorvator.DataModels.HumanResources.FST_Abrechnungsmodelle_Abschlussberechnungen With {.BerechnungUID = Guid.NewGuid(), .ModellUID = model, .Wert = 3, .SortId = 2})
            Try
                Dim calculations As New EndValueCalculationsRepository(Contexts.ContextFactory)
                ' .Result blocks until the async read finishes.
                Dim edited = calculations.GetCalculationsAsync({model}).Result.Single(Function(c) c.SortId = 1)
                edited.Value = 5
                calculations.MarkAsChanged(edited)
                ' Sorting makes the check order-free: value 2 became 5 and value 3 is unchanged,
                ' so the values are 3 and 5.
                Assert.Equal({3D, 5D}, calculations.GetCalculationsAsync({model}).Result.Select(Function(c) c.Value).OrderBy(Function(v) v))
            Finally
                ' The repository never saved, so only the two seeded rows need removing.
                RemoveRows(Function(c) c.FST_Abrechnungsmodelle_AbschlussberechnungenSet, Function(x) x.ModellUID = model)
            End Try
        End Sub
    End Class
End Namespace
