Imports Models.Settlements
Imports Repositories.Settlements
Imports Xunit

Namespace DataTests
    ''' <summary>Settlements on MariaDB.</summary>
    Public Class SettlementsTests
        <Fact>
        Public Sub DeletedSettlementModelIsCancelledWithItsAccounts()
            Dim account = Guid.NewGuid()
            Dim models As New SettlementModelsRepository(Contexts.ContextFactory)
            Dim model As New SettlementModel With {.SettlementModelUID = Guid.NewGuid(), .NameLong = "Nachtzuschlag", .NameShort = "NZ", .Valuefactor = 1.25F}
            model.BookingAccounts.Add(account)
            models.Add(model)
            Save(AddressOf models.SaveChanges)
            Try
                Dim again As New SettlementModelsRepository(Contexts.ContextFactory)
                Dim loaded = again.GetAll().Single(Function(m) m.SettlementModelUID = model.SettlementModelUID)
                Assert.Equal(1.25F, loaded.Valuefactor)
                Assert.Equal({account}, loaded.BookingAccounts)
                again.Delete(loaded)
                Save(AddressOf again.SaveChanges)

                Dim afterwards As New SettlementModelsRepository(Contexts.ContextFactory)
                Assert.DoesNotContain(afterwards.GetAll(), Function(m) m.SettlementModelUID = model.SettlementModelUID)
                Dim cancelled = afterwards.GetAll(showDeleted:=True).Single(Function(m) m.SettlementModelUID = model.SettlementModelUID)
                Assert.True(cancelled.Storno)
                Assert.Equal({account}, cancelled.BookingAccounts)
            Finally
                RemoveRows(Function(c) c.FST_Abrechnungsmodelle_KontenSet, Function(x) x.ModellUID = model.SettlementModelUID)
                RemoveRows(Function(c) c.FST_AbrechnungsmodelleSet, Function(x) x.AbrechnungsmodellUID = model.SettlementModelUID)
            End Try
        End Sub
    End Class
End Namespace
