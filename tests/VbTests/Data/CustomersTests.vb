Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Repositories.CustomerManagement
Imports ViewModels.CustomerManagement
Imports Xunit

Namespace DataTests
    ''' <summary>Customers and contacts: 013's view models over 012's repositories on MariaDB.</summary>
    Public Class CustomersTests
        <Fact>
        Public Sub BaseArticlesViewModelSavesANewArticleAndItsEdit()
            ' Each blocking .Wait() lets the test run the view model's async steps in order.
            Dim viewModel As New EditBaseArticlesViewModel(New BaseArticlesRepository(Contexts.ContextFactory), New Rethrowing())
            viewModel.LoadBaseArticlesAsync().Wait()
            ' CreateNewArticle leaves the new article selected, so the name set next and the id
            ' read after saving belong to it.
            viewModel.CreateNewArticle()
            viewModel.ArticleName = "Wartungsvertrag"
            viewModel.SaveChangesAsync().Wait()
            ' The id is read after the save so that the Finally block can remove the row by it.
            Dim id = viewModel.SelectedArticle.ArticleUID
            Try
                ' A fresh view model over a new repository shows what the database holds, not the
                ' first one's state.
                Dim again As New EditBaseArticlesViewModel(New BaseArticlesRepository(Contexts.ContextFactory), New Rethrowing())
                again.LoadBaseArticlesAsync().Wait()
                ' Selecting an article fills the edit fields, such as ArticleName, from it.
                again.SelectedArticle = again.Articles.Single(Function(a) a.ArticleUID = id)
                Assert.Equal("Wartungsvertrag", again.ArticleName)
                again.ArticleDongleCode = 4711
                ' An edit of a loaded article counts as unsaved until SaveChangesAsync runs;
                ' afterwards the flags flip, as the next asserts check.
                Assert.True(again.HasUnsavedChanges)
                again.SaveChangesAsync().Wait()
                Assert.True(again.HasSavedChanges)
                Assert.False(again.HasUnsavedChanges)
                ' The view model's ArticleDongleCode is stored as the article's DongleUserCode,
                ' here read by yet another repository.
                Assert.Equal(4711, New BaseArticlesRepository(Contexts.ContextFactory).GetArticle(id).DongleUserCode)
            Finally
                ' Removal sits in Finally, so the article goes even when an assert fails.
                RemoveRows(Function(c) c.BasisartikelSet, Function(x) x.BasisArtikelUID = id)
            End Try
        End Sub

        <Fact>
        Public Sub SupportSearchFindsACustomerByPartOfItsName()
            ' The random hex suffix makes the name unique, so the search can match this customer
            ' alone.
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Schreinerei " & Guid.NewGuid().ToString("N"), .Ort = "Lindau"}
            Store(customer)
            Try
                ' Substring(5, 20) of "Schreinerei " plus the hex takes "inerei " and the first 13
                ' hex characters, so the term starts inside the name and the search must match on
                ' a part of it.
                Dim found = New Repositories.Support.SupportCustomerInfoRepository(Contexts.ContextFactory, Nothing).SearchCustomer(customer.Bezeichnung.Substring(5, 20))
                ' Comparing with a one-element array checks both that the customer is found and
                ' that nothing else is.
                Assert.Equal({customer.KundeUID}, found.Select(Function(x) x.CustomerUID))
            Finally
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID)
            End Try
        End Sub

        <Fact>
        Public Sub ContactsOfACustomerAreSavedChangedAndDeleted()
            Dim customerId = Guid.NewGuid()
            ' Both contacts are added to one repository and written by a single SaveChanges.
            Dim contacts As New ContactsRepository(Contexts.ContextFactory)
            Dim first As New Contact With {.ContactUID = Guid.NewGuid(), .CustomerUID = customerId, .Firstname = "Eva", .Lastname = "Sommer", .City = "Lindau", .SortId = 1}
            contacts.Add(first)
            contacts.Add(New Contact With {.ContactUID = Guid.NewGuid(), .CustomerUID = customerId, .Firstname = "Paul", .Lastname = "Sommer", .SortId = 2})
            contacts.SaveChanges()
            Try
                Dim again As New ContactsRepository(Contexts.ContextFactory)
                ' The rows are put in SortId order here, so the assert does not rest on the order
                ' the repository returns.
                Dim loaded = again.GetCustomerContacts({customerId}).OrderBy(Function(c) c.SortId).ToList()
                Assert.Equal({"Eva", "Paul"}, loaded.Select(Function(c) c.Firstname))
                loaded(0).City = "Bregenz"
                ' The change and the deletion stay pending in this repository until the
                ' SaveChanges below writes both at once.
                again.MarkAsChanged(loaded(0))
                again.Delete(loaded(1))
                again.SaveChanges()

                ' A third repository reads the database: Eva's new city must be stored and Paul's
                ' row gone.
                Dim afterwards As New ContactsRepository(Contexts.ContextFactory)
                Assert.Equal("Bregenz", afterwards.GetContact(first.ContactUID).City)
                Assert.Equal({first.ContactUID}, afterwards.GetCustomerContacts({customerId}).Select(Function(c) c.ContactUID))
            Finally
                ' Removing by customer id clears whatever rows of this customer remain, however
                ' far the test got.
                RemoveRows(Function(c) c.AnsprechpartnerSet, Function(x) x.KundeUID = customerId)
            End Try
        End Sub

        <Fact>
        Public Sub ContactsByIdHoldAPendingNewContactAndAStoredOneWithItsPendingChangeOrDeletion()
            Dim customerId = Guid.NewGuid()
            Dim contacts As New ContactsRepository(Contexts.ContextFactory)
            ' One contact is saved first and a second stays added but unsaved, so GetContacts has
            ' to merge stored and pending contacts.
            Dim stored As New Contact With {.ContactUID = Guid.NewGuid(), .CustomerUID = customerId, .Firstname = "Eva", .Lastname = "Sommer", .SortId = 1}
            contacts.Add(stored)
            contacts.SaveChanges()
            Try
                Dim pending As New Contact With {.ContactUID = Guid.NewGuid(), .CustomerUID = customerId, .Firstname = "Paul", .Lastname = "Sommer", .SortId = 2}
                contacts.Add(pending)
                ' The names are sorted before comparing, so the order GetContacts returns does not
                ' matter.
                Assert.Equal({"Eva", "Paul"}, contacts.GetContacts({stored.ContactUID, pending.ContactUID}).Select(Function(c) c.Firstname).OrderBy(Function(n) n))
                stored.Firstname = "Eva-Maria"
                contacts.MarkAsChanged(stored)
                ' The changed first name shows while the change is only marked, not saved.
                Assert.Equal({"Eva-Maria", "Paul"}, contacts.GetContacts({stored.ContactUID, pending.ContactUID}).Select(Function(c) c.Firstname).OrderBy(Function(n) n))
                Using context = Contexts.ContextFactory.Invoke()
                    ' The overload that takes a caller's context must give the same view with the
                    ' pending change and the pending contact.
                    Assert.Equal({"Eva-Maria", "Paul"}, contacts.GetContacts(context, {stored.ContactUID, pending.ContactUID}).Select(Function(c) c.Firstname).OrderBy(Function(n) n))
                End Using
                contacts.Delete(stored)
                ' The stored contact vanishes as soon as it is marked deleted, while the unsaved
                ' one stays listed.
                Assert.Equal({"Paul"}, contacts.GetContacts({stored.ContactUID, pending.ContactUID}).Select(Function(c) c.Firstname))
            Finally
                ' Only the first contact ever reached the database; removing by customer id covers
                ' it.
                RemoveRows(Function(c) c.AnsprechpartnerSet, Function(x) x.KundeUID = customerId)
            End Try
        End Sub

        <Fact>
        Public Sub ContactWaysOfAContactShowTheirState()
            ' The state is stored first, since the first contact way refers to it by StateUID.
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Bevorzugt", .Kürzel = "BV", .Farbe = 65280}
            Store(state)
            Dim contactId = Guid.NewGuid()
            Dim ways As New CustomerContactWaysRepository(Contexts.ContextFactory)
            ways.Add(New ContactWay With {.ContactWayUID = Guid.NewGuid(), .ContactUID = contactId, .ContactAddress = "0831 4711", .Type = KontaktTypen.FestGeschäftlich, .StateUID = state.StatusUID, .SortId = 1})
            ' The second way has no StateUID, so it shows no state.
            ways.Add(New ContactWay With {.ContactWayUID = Guid.NewGuid(), .ContactUID = contactId, .ContactAddress = "info@sommer.de", .Type = KontaktTypen.Mail, .SortId = 2})
            ways.SaveChanges()
            Try
                Dim again As New CustomerContactWaysRepository(Contexts.ContextFactory)
                Dim loaded = again.GetContactWays({contactId}).OrderBy(Function(w) w.SortId).ToList()
                Assert.Equal({"0831 4711", "info@sommer.de"}, loaded.Select(Function(w) w.ContactAddress))
                ' Name and colour of a way come from the state row it refers to: "Bevorzugt" and
                ' 65280.
                Assert.Equal("Bevorzugt", loaded(0).StateName)
                Assert.Equal(65280, loaded(0).StateColor)
                ' A way without a state reports -1 as its colour.
                Assert.Equal(-1, loaded(1).StateColor)

                again.Delete(loaded(1))
                again.SaveChanges()
                ' A new repository shows that the deletion reached the database and left the first
                ' way alone.
                Assert.Equal({"0831 4711"}, New CustomerContactWaysRepository(Contexts.ContextFactory).GetContactWays({contactId}).Select(Function(w) w.ContactAddress))
            Finally
                ' Ways are removed by their contact id, then the state row by its own id.
                RemoveRows(Function(c) c.AnsprechpartnerKontakteSet, Function(x) x.AnsprechpartnerUID = contactId)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StatusUID)
            End Try
        End Sub

        <Fact>
        Public Sub ContractItemBuiltByItsViewModelFromAValidArticleIsSaved()
            ' One article is valid since yesterday with no end; the other ended yesterday, so only
            ' the first may be offered.
            Dim valid As New FST_Vertragsartikel With {.ArtikelUID = Guid.NewGuid(), .Bezeichnung = "Wartung " & Guid.NewGuid().ToString("N"), .Kürzel = "WA", .StandardBetragBrutto = 15, .GültigAb = Date.Today.AddDays(-1)}
            Dim expired As New FST_Vertragsartikel With {.ArtikelUID = Guid.NewGuid(), .Bezeichnung = "Altvertrag", .Kürzel = "AV", .GültigAb = #2020-01-01#, .GültigBis = Date.Today.AddDays(-1)}
            Store(valid, expired)
            Dim contractId = Guid.NewGuid()
            Try
                Dim viewModel As New AddContractItemViewModel(Contexts.ContextFactory)
                viewModel.LoadArticlesAsync().Wait()
                ' The expired article must not be among the articles the view model loads.
                Assert.DoesNotContain(viewModel.Articles, Function(a) a.ArtikelUID = expired.ArtikelUID)
                viewModel.SelectedArticle = viewModel.Articles.Single(Function(a) a.ArtikelUID = valid.ArtikelUID)
                viewModel.Amount = 3
                viewModel.PriceBrutto = 12.5F
                ' The item is built from the selected article, the amount and the gross price.
                Dim item = viewModel.GetContractItem()
                ' The item is tied to a fresh contract id, which the query below and the cleanup
                ' select by.
                item.ContractUID = contractId
                Dim items As New ContractItemsRepository(Contexts.ContextFactory)
                items.Add(item)
                items.SaveChanges()

                Dim saved = New ContractItemsRepository(Contexts.ContextFactory).GetItemsInContracts({contractId}).Single()
                Assert.Equal(valid.Bezeichnung, saved.ArticleName)
                ' The total is amount times gross price: 3 × 12.5 = 37.5.
                Assert.Equal(37.5F, saved.PriceTotal)
                ' The net price holds 19 % tax less: 12.50 / 1.19.
                Using context = Contexts.ContextFactory.Invoke()
                    ' 12.50 / 1.19 is 10.504…, yet the exact compare expects 10.5, so the stored
                    ' net amount is held to cents.
                    Assert.Equal(10.5F, context.VertragsobjekteSet.Single(Function(x) x.VertragUID = contractId).BetragNetto)
                End Using
            Finally
                ' The contract rows go before the articles; the articles' condition with OrElse
                ' takes both of them.
                RemoveRows(Function(c) c.VertragsobjekteSet, Function(x) x.VertragUID = contractId)
                RemoveRows(Function(c) c.FST_VertragsartikelSet, Function(x) x.ArtikelUID = valid.ArtikelUID OrElse x.ArtikelUID = expired.ArtikelUID)
            End Try
        End Sub
    End Class
End Namespace
