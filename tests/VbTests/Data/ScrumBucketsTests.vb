Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.ScrumBuckets
Imports Xunit

Namespace DataTests
    ''' <summary>Scrum buckets through the scrum bucket unit of work, on MariaDB.</summary>
    Public Class ScrumBucketsTests
        <Fact>
        Public Sub SavedBucketsAreReadBackWithTheirStatesNameAndIcon()
            ' The status points at the symbol and the done bucket points at the status, so that
            ' bucket's name and icon come from the status and its symbol.
            Dim symbol As New Symbole With {.SymbolUID = Guid.NewGuid(), .Bezeichnung = "Haken", .SymbolMittel = {1, 2, 3}}
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Typ = StatuswerteTypen.Task, .Bezeichnung = "Erledigt", .SymbolUID = symbol.SymbolUID}
            Store(symbol, state)
            Dim done As New Bucket With {.BucketUID = Guid.NewGuid(), .Name = "Fertig", .LinkTyp = ScrumBucketLinkTypen.AufgabenStatus, .LinkUID = state.StatusUID}
            ' The open bucket has the same link type but no link id, so its link resolves to
            ' nothing.
            Dim open As New Bucket With {.BucketUID = Guid.NewGuid(), .Name = "Offen", .LinkTyp = ScrumBucketLinkTypen.AufgabenStatus}
            Dim work As New Repositories.ScrumBuckets.ScrumBucketUnitOfWork(Contexts.ContextFactory)
            work.Bucket.Add(done)
            work.Bucket.Add(open)
            ' The buckets are written through one unit of work and read back through another, so
            ' the check runs against the stored rows.
            work.SaveChanges()
            Try
                Dim buckets = New Repositories.ScrumBuckets.ScrumBucketUnitOfWork(Contexts.ContextFactory).Bucket
                ' Ordering by name puts the linked bucket at index 0 and the unlinked one at index
                ' 1.
                Dim loaded = buckets.GetBuckets(New ViewModels.ScrumBuckets.BucketsQuery({done.BucketUID, open.BucketUID})).OrderBy(Function(b) b.Name).ToList()
                Assert.Equal({"Fertig", "Offen"}, loaded.Select(Function(b) b.Name))
                Assert.Equal("Erledigt", loaded(0).LinkName)
                Assert.Equal(New Byte() {1, 2, 3}, loaded(0).LinkIcon)
                ' A bucket with no link gets an empty link name, not Nothing.
                Assert.Equal("", loaded(1).LinkName)
                ' The overload that takes bare ids resolves the link name in the same way as the
                ' query object does.
                Assert.Equal("Erledigt", buckets.GetBuckets({done.BucketUID}).Single().LinkName)
            Finally
                ' The buckets are removed before the status they link to, and the status before
                ' its symbol.
                RemoveRows(Function(c) c.Buckets, Function(x) x.BucketUID = done.BucketUID OrElse x.BucketUID = open.BucketUID)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StatusUID)
                RemoveRows(Function(c) c.SymboleSet, Function(x) x.SymbolUID = symbol.SymbolUID)
            End Try
        End Sub
    End Class
End Namespace
