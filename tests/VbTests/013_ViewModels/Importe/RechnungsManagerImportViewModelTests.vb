Imports HumanResourcesEnums
Imports Models.RechnungsManager
Imports ViewModels.Importe.RechnungsManager
Imports ViewModels.RechnungsManager
Imports Xunit
Imports VbTests.DataTests.MariaDb

Namespace ViewModelsImporte
    ''' <summary>The invoice manager import on MariaDB.</summary>
    Public Class RechnungsManagerImportViewModelTests
        <Fact>
        Public Sub ASecondImportOfTheSameFile_MatchesWhatTheFirstStored()
            ' One fake file instance serves both imports, so both see the same random CustomerId.
            Dim source As New InvoiceFile()
            ' The repository factory ignores the file name and always hands back the fake.
            ' ImportFile only has to be set so that ImportData has a file to name.
            Dim viewModel As New RechnungsManagerImportViewModel(Contexts.ContextFactory, {}, Guid.NewGuid(), New Rethrowing(), Function(file) source, Nothing, Nothing) With {.ImportFile = "rechnungen.mdb"}
            Try
                ' The file is imported twice in a row. Every assertion below checks that the
                ' second run left the same single rows as the first, not duplicates.
                viewModel.ImportData()
                viewModel.ImportData()

                Using context = Contexts.ContextFactory.Invoke()
                    ' Single throws if the second import added another customer with the same
                    ' number.
                    Dim customer = context.KundenSet.Single(Function(x) x.Kundennummer = source.CustomerId)
                    Assert.Equal("Gasthof Linde", customer.Bezeichnung)
                    ' Exactly one licence key is expected, and its ID is the dongle serial "SN-"
                    ' plus the customer number.
                    Assert.Equal({"SN-" & source.CustomerId}, context.LizenzschlüsselSet.Where(Function(x) x.KundeUID = customer.KundeUID).Select(Function(x) x.ID).ToList())
                    Dim invoice = context.VorgängeSet.Single(Function(x) x.KundeUID = customer.KundeUID)
                    ' Typ is stored as a number and is cast back to the enum for the comparison.
                    Assert.Equal(Vorgangstypen.Rechnung, CType(invoice.Typ, Vorgangstypen))
                    ' Two positions, not four, proves the second run did not append the positions
                    ' again.
                    Assert.Equal(2, context.VorgangspositionenSet.Count(Function(x) x.VorgangUID = invoice.VorgangUID))
                    ' The fee of 7.5 comes from the single warning in the file, linked to the
                    ' invoice through ProcessId.
                    Assert.Equal(7.5D, context.MahnungenSet.Single(Function(x) x.VorgangUID = invoice.VorgangUID).Mahngebühr)
                    ' The file repeats contract number CustomerId for "Pflege A" and "Pflege B".
                    ' Only "Pflege B", the later one, may remain under that number.
                    Assert.Equal({"Pflege B"}, context.VerträgeSet.Where(Function(x) x.VertragNr = source.CustomerId).Select(Function(x) x.Bezeichnung).ToList())
                End Using
            Finally
                ' Cleanup runs even when an assertion failed. It deletes dependent rows before the
                ' invoices and customers they point to.
                Using context = Contexts.ContextFactory.Invoke()
                    Dim customers = context.KundenSet.Where(Function(x) x.Kundennummer = source.CustomerId).Select(Function(x) x.KundeUID).ToList()
                    Dim invoices = context.VorgängeSet.Where(Function(x) customers.Contains(x.KundeUID)).Select(Function(x) x.VorgangUID).ToList()
                    ' VorgangUID is nullable on warnings, so HasValue is checked before Contains.
                    context.MahnungenSet.RemoveRange(context.MahnungenSet.Where(Function(x) x.VorgangUID.HasValue AndAlso invoices.Contains(x.VorgangUID.Value)))
                    ' Warning types are matched by Id because the fake gives its warning type the
                    ' CustomerId as Id.
                    context.MahnartenSet.RemoveRange(context.MahnartenSet.Where(Function(x) x.Id = source.CustomerId))
                    context.VorgangspositionenSet.RemoveRange(context.VorgangspositionenSet.Where(Function(x) invoices.Contains(x.VorgangUID)))
                    context.VorgängeSet.RemoveRange(context.VorgängeSet.Where(Function(x) invoices.Contains(x.VorgangUID)))
                    context.VerträgeSet.RemoveRange(context.VerträgeSet.Where(Function(x) customers.Contains(x.KundeUID)))
                    context.LizenzschlüsselSet.RemoveRange(context.LizenzschlüsselSet.Where(Function(x) customers.Contains(x.KundeUID)))
                    context.KundensichtbarkeitenSet.RemoveRange(context.KundensichtbarkeitenSet.Where(Function(x) customers.Contains(x.KundeUID)))
                    context.KundenSet.RemoveRange(context.KundenSet.Where(Function(x) customers.Contains(x.KundeUID)))
                    context.SaveChanges()
                End Using
            End Try
        End Sub

        <Fact>
        Public Sub ACompanyNameHoldingTheLettersAgKeepsItsOwnLegalForm()
            ' Random.Next excludes its upper bound, so the number lies in 100000..899999. This
            ' keeps it apart from other rows in the shared database.
            Dim customerId = New Random().Next(100000, 900000)
            ' The fake answers only GetCustomers. The company name "Verlag Hansen OHG" contains
            ' the letters "ag" inside "Verlag".
            Dim source = New InterfaceFake(Of IRechnungsManagerRepository)().Answer("GetCustomers", Function(a) {New Customer With {.Id = customerId, .SearchName = "Verlag Hansen", .CompanyName = "Verlag Hansen OHG", .IsCurrent = True}})
            Dim viewModel As New RechnungsManagerImportViewModel(Contexts.ContextFactory, {}, Guid.NewGuid(), New Rethrowing(), Function(file) source.Instance, Nothing, Nothing) With {.ImportFile = "rechnungen.mdb"}
            ' Starting with an empty list lets the Finally block run its deletes even if
            ' ImportData throws before the list is filled.
            Dim customers As New List(Of Guid)
            Try
                viewModel.ImportData()
                Using context = Contexts.ContextFactory.Invoke()
                    customers = context.KundenSet.Where(Function(x) x.Kundennummer = customerId).Select(Function(x) x.KundeUID).ToList()
                    ' The firm must be stored as OhG, so the "ag" inside "Verlag" must not turn it
                    ' into an AG.
                    Assert.Equal(Unternehmensformen.OhG, CType(context.KundenfirmenSet.Single(Function(x) customers.Contains(x.KundeUID)).Unternehmensform, Unternehmensformen))
                End Using
            Finally
                ' Rows are removed in the order firm, visibility, customer, so nothing still
                ' refers to a deleted customer.
                RemoveRows(Function(c) c.KundenfirmenSet, Function(x) customers.Contains(x.KundeUID))
                RemoveRows(Function(c) c.KundensichtbarkeitenSet, Function(x) customers.Contains(x.KundeUID))
                RemoveRows(Function(c) c.KundenSet, Function(x) customers.Contains(x.KundeUID))
            End Try
        End Sub

        <Fact>
        Public Sub ContractStatesAreNotImportedWhenTheirImportIsUnchecked()
            Dim stateId = New Random().Next(100000, 900000)
            ' The fake offers one contract state with a random Id, which would show up as a status
            ' value with SortId stateId.
            Dim source = New InterfaceFake(Of IRechnungsManagerRepository)().Answer("GetContractStates", Function(a) {New ContractState With {.Id = stateId, .Name = "Gekündigt"}})
            ' ImportContractStates is False, so the state the fake offers must be skipped.
            Dim viewModel As New RechnungsManagerImportViewModel(Contexts.ContextFactory, {}, Guid.NewGuid(), New Rethrowing(), Function(file) source.Instance, Nothing, Nothing) With {.ImportFile = "rechnungen.mdb", .ImportContractStates = False}
            Try
                viewModel.ImportData()
                Using context = Contexts.ContextFactory.Invoke()
                    ' The test looks for the status row by type 25 and the random SortId. No such
                    ' row may exist after the import.
                    Assert.False(context.StatuswerteSet.Any(Function(x) x.Typ = 25 AndAlso x.SortId = stateId))
                End Using
            Finally
                ' The same filter is deleted anyway, so a wrongly imported row does not outlive
                ' the test.
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.Typ = 25 AndAlso x.SortId = stateId)
            End Try
        End Sub

        <Fact>
        Public Async Function EachUserIsOfferedTheAccountsOfHisOwnVisibilityLevel() As Task
            Dim business = Guid.NewGuid()
            ' The clerk has visibility permission 0 and the manager 2. The safe and the reserve
            ' account below are both at level 2.
            Dim clerk As New Lorvator.DataModels.HumanResources.ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .Sichtbarkeitsberechtigung = 0}
            Dim manager As New Lorvator.DataModels.HumanResources.ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .Sichtbarkeitsberechtigung = 2}
            ' Each user is tied to one employment, which links a view model's employment UID to a
            ' user.
            Dim users = {clerk, manager}.Select(Function(x) New Lorvator.DataModels.HumanResources.FST_Benutzer With {.BenutzerUID = Guid.NewGuid(), .BeschäftigungUID = x.BeschäftigungUID}).ToArray()
            Dim safe As New Lorvator.DataModels.HumanResources.Geldkonten With {.GeldkontoUID = Guid.NewGuid(), .BetriebUID = business, .Bezeichnung = "Tresor", .Sichtbarkeitslevel = 2}
            Dim reserve As New Lorvator.DataModels.HumanResources.Konten With {.BuchungskontoUID = Guid.NewGuid(), .Aktiv = True, .Bezeichnung = "Rücklagen", .Sichtbarkeitslevel = 2}
            ' All six rows are stored before the loop, so both view models load from the same
            ' data.
            Store(clerk, manager, users(0), users(1), safe, reserve)
            Try
                For Each employment In {clerk, manager}
                    ' The business list holds the safe's BetriebUID, so the safe is in scope. The
                    ' repository factory returns Nothing because only loading is exercised here.
                    Dim viewModel As New RechnungsManagerImportViewModel(Contexts.ContextFactory, {business}, employment.BeschäftigungUID, New Rethrowing(), Function(file) Nothing, Nothing, Nothing)
                    Await viewModel.LoadDataAsync()
                    ' The level-2 accounts must be offered only to the manager, who has level 2.
                    ' They must be hidden from the clerk, who has level 0.
                    Assert.Equal(employment Is manager, viewModel.MoneyAccounts.Any(Function(x) x.Value = safe.GeldkontoUID))
                    Assert.Equal(employment Is manager, viewModel.Accounts.Any(Function(x) x.Value = reserve.BuchungskontoUID))
                Next
            Finally
                ' Accounts are removed first, then users, then employments, because users refer to
                ' employments.
                RemoveRows(Function(c) c.GeldkontenSet, Function(x) x.GeldkontoUID = safe.GeldkontoUID)
                RemoveRows(Function(c) c.KontenSet, Function(x) x.BuchungskontoUID = reserve.BuchungskontoUID)
                Dim ids = users.Select(Function(x) x.BenutzerUID).ToList()
                RemoveRows(Function(c) c.FST_BenutzerSet, Function(x) ids.Contains(x.BenutzerUID))
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = clerk.BeschäftigungUID OrElse x.BeschäftigungUID = manager.BeschäftigungUID)
            End Try
        End Function

        ''' <summary>One customer with a dongle and an invoice of two positions that was warned once.</summary>
        Private Class InvoiceFile
            Implements IRechnungsManagerRepository

            ''' <summary>
            ''' Each instance draws its own number. It also serves as process Id, warning type Id
            ''' and contract number, so the cleanup can find every row by it.
            ''' </summary>
            Public ReadOnly CustomerId As Integer = New Random().Next(100000, 900000)

            Public Function GetCustomers() As IEnumerable(Of Customer) Implements IRechnungsManagerRepository.GetCustomers
                Return {New Customer With {.Id = CustomerId, .SearchName = "Gasthof Linde", .IsCurrent = True}}
            End Function
            Public Function GetDongles() As IEnumerable(Of DongleEntry) Implements IRechnungsManagerRepository.GetDongles
                Return {New DongleEntry With {.CustomerId = CustomerId, .Serialnumber = "SN-" & CustomerId, .DongleDay = #2024-01-02#}}
            End Function
            Public Function GetProcesses() As IEnumerable(Of Process) Implements IRechnungsManagerRepository.GetProcesses
                ' ProcessId equals CustomerId, which is what the warning's ProcessId points back
                ' to.
                Return {New Process With {.CustomerId = CustomerId, .ProcessId = CustomerId, .Type = Vorgangstypen.Rechnung, .Day = #2024-02-01#, .Subject = "Wartung",
                    .Positions = New List(Of ProcessPosition) From {New ProcessPosition With {.Position = 1, .Text = "Wartung"}, New ProcessPosition With {.Position = 2, .Text = "Anfahrt"}}}}
            End Function
            Public Function GetWarningTypes() As IEnumerable(Of WarningType) Implements IRechnungsManagerRepository.GetWarningTypes
                Return {New WarningType With {.Id = CustomerId, .Title = "1. Mahnung"}}
            End Function
            Public Function GetWarnings() As IEnumerable(Of Warning) Implements IRechnungsManagerRepository.GetWarnings
                ' The warning ties the invoice (by ProcessId and type) to the warning type (by
                ' WarningTypeId) and carries the fee of 7.5.
                Return {New Warning With {.ProcessId = CustomerId, .ProcessType = Vorgangstypen.Rechnung, .WarningTypeId = CustomerId, .Day = #2024-03-01#, .WarningPrice = 7.5D}}
            End Function

            ''' <summary>
            ''' Parts of the file not under test return empty sequences.
            ''' </summary>
            Public Function GetContractArticles() As IEnumerable(Of ContractArticle) Implements IRechnungsManagerRepository.GetContractArticles
                Return {}
            End Function
            Public Function GetContractPayments() As IEnumerable(Of ContractPayment) Implements IRechnungsManagerRepository.GetContractPayments
                Return {}
            End Function
            Public Function GetContracts() As IEnumerable(Of Contract) Implements IRechnungsManagerRepository.GetContracts
                ' The file repeats a contract number.
                Return {New Contract With {.ContractNumber = CustomerId, .CustomerId = CustomerId, .Name = "Pflege A", .StartDate = #2024-01-01#},
                        New Contract With {.ContractNumber = CustomerId, .CustomerId = CustomerId, .Name = "Pflege B", .StartDate = #2024-01-01#}}
            End Function
            Public Function GetContractStates() As IEnumerable(Of ContractState) Implements IRechnungsManagerRepository.GetContractStates
                Return {}
            End Function
            Public Function GetProcessArticles() As IEnumerable(Of ProcessArticle) Implements IRechnungsManagerRepository.GetProcessArticles
                Return {}
            End Function
            Public Function GetProcessPayments() As IEnumerable(Of ProcessPayment) Implements IRechnungsManagerRepository.GetProcessPayments
                Return {}
            End Function
            Public Function GetSerialnumbers() As IEnumerable(Of SerialNumber) Implements IRechnungsManagerRepository.GetSerialnumbers
                Return {}
            End Function
        End Class
    End Class
End Namespace
