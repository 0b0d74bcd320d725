Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Repositories.Feeds
Imports Xunit

Namespace DataTests
    ''' <summary>Feeds and posts on MariaDB.</summary>
    Public Class FeedsTests
        ''' <summary>
        ''' Stores one customer row with a name that is unique to the run. It checks that
        ''' CustomersRepository finds the row both by a Query predicate on the mapped Name and by
        ''' KundeUID, and that it returns Nothing for an unknown id. Finally removes the row whether
        ''' or not the assertions pass.
        ''' </summary>
        <Fact>
        Public Sub FeedCustomersAreFoundByQueryAndById()
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Bäckerei Sommer " & Guid.NewGuid().ToString("N")}
            Store(customer)
            Try
                Dim customers As New CustomersRepository(Contexts.ContextFactory)
                Dim found = customers.GetItems(New Query(Of Models.Feeds.Customer)(Function(c) c.Name = customer.Bezeichnung)).Single()
                Assert.Equal(customer.KundeUID, found.CustomerUID)
                Assert.Equal(customer.Bezeichnung, customers.GetItem(customer.KundeUID).Name)
                Assert.Null(customers.GetItem(Guid.NewGuid()))
            Finally
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID)
            End Try
        End Sub
    End Class
End Namespace
