Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DataModelsHumanResources
    Public Class CopyFromTests
        <Fact>
        Public Sub ArticleCopiesItsValuesButKeepsItsOwnIdentity()
            ' CopyFrom takes over the name, net price and group id of the source but keeps the
            ' target's own ArtikelUID.
            Dim target = New Vorgangsartikel With {.ArtikelUID = Guid.NewGuid()}
            Dim source = New Vorgangsartikel With {.ArtikelUID = Guid.NewGuid(), .Bezeichnung1 = "Kaffee", .PreisNetto = 2.5D, .GruppeUID = Guid.NewGuid()}
            Dim ownId = target.ArtikelUID
            target.CopyFrom(source)
            Assert.Equal("Kaffee", target.Bezeichnung1)
            Assert.Equal(2.5D, target.PreisNetto)
            Assert.Equal(source.GruppeUID, target.GruppeUID)
            Assert.Equal(ownId, target.ArtikelUID)
        End Sub

        <Fact>
        Public Sub NothingLeavesASetUnchanged()
            ' CopyFrom(Nothing) changes nothing and does not throw.
            Dim target = New VorgangsSets With {.Bezeichnung = "Frühstück", .Id = 4}
            target.CopyFrom(Nothing)
            Assert.Equal("Frühstück", target.Bezeichnung)
            Assert.Equal(4, target.Id)
        End Sub
    End Class
End Namespace
