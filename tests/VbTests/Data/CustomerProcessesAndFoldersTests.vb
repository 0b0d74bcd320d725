Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Repositories.CustomerManagement
Imports Xunit

Namespace DataTests
    ''' <summary>A customer's processes and a system's folders through the customer unit of work, on MariaDB.</summary>
    Public Class CustomerProcessesAndFoldersTests
        ''' <summary>
        ''' Stores a bill with three rows and a process of another customer; only the bill may be
        ''' listed for this customer's id, with totals built from its rows.
        ''' </summary>
        <Fact>
        Public Sub ProcessesOfACustomerCarryTheirPositionTotals()
            Dim customerId = Guid.NewGuid()
            Dim bill As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .KundeUID = customerId, .Typ = Vorgangstypen.Rechnung, .Titel = "Kasse", .Datum = #2031-04-02#}
            ' The second process gets its own random customer id, so GetProcesses must filter by
            ' customer; Single fails if that process is listed too.
            Store(bill, New Vorgänge With {.VorgangUID = Guid.NewGuid(), .KundeUID = Guid.NewGuid(), .Titel = "Fremd", .Datum = #2031-04-02#},
                  New Vorgangspositionen With {.VorgangspositionUID = Guid.NewGuid(), .VorgangUID = bill.VorgangUID, .Position = 1, .Gesamt = 90D, .Rabattbetrag = 10D, .Zeilentyp = VorgangspositionZeilentypen.Position},
                  New Vorgangspositionen With {.VorgangspositionUID = Guid.NewGuid(), .VorgangUID = bill.VorgangUID, .Position = 2, .Gesamt = 40D, .Zeilentyp = VorgangspositionZeilentypen.Position},
                  New Vorgangspositionen With {.VorgangspositionUID = Guid.NewGuid(), .VorgangUID = bill.VorgangUID, .Position = 3, .Gesamt = 130D, .Zeilentyp = VorgangspositionZeilentypen.Zwischensumme})

            Dim processes = New CustomerUnitOfWork(Contexts.ContextFactory).Processes
            Dim listed = processes.GetProcesses({customerId}).Single()

            Assert.Equal("Kasse", listed.Title)
            Assert.Equal(Vorgangstypen.Rechnung, listed.Type)
            ' Only the two rows of type Position count. The subtotal row of 130 is left out, so
            ' the total price is 90 + 40 = 130 and the discount is the 10 of the first row alone.
            Assert.Equal(2, listed.TotalPositions)
            Assert.Equal(130D, listed.TotalPrice)
            Assert.Equal(10D, listed.TotalDiscount)
            ' The process read by its id carries the stored date as Day.
            Assert.Equal(#2031-04-02#, processes.GetProcess(bill.VorgangUID).Day)
        End Sub

        <Fact>
        Public Sub FoldersOfASystemAreSavedAndListedWithTheirCreatorAndChanges()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Jana"}
            ' The folder's creator is this employment, not the employee; its name is reached
            ' through the employment's MitarbeiterUID, giving the employee's Rufname "Jana".
            Dim creator As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Store(employee, creator)
            Dim folder As New SystemFolder With {.FolderUID = Guid.NewGuid(), .SystemUID = Guid.NewGuid(), .Name = "Belege", .Folder = "C:\Belege", .CreatorUID = creator.BeschäftigungUID, .State = SystemOrdnerStatuswerte.Inaktiv}
            Dim work As New CustomerUnitOfWork(Contexts.ContextFactory)
            work.SystemFolders.Add(folder)
            ' Add only marks the folder in this unit of work; SaveChanges writes it.
            work.SaveChanges()

            ' A second unit of work reads the folder back from the database, not from the first
            ' one's pending add.
            Dim again As New CustomerUnitOfWork(Contexts.ContextFactory)
            Dim stored = again.SystemFolders.GetFolder(folder.FolderUID)
            Assert.Equal("Jana", stored.CreatorName)
            Assert.Equal(SystemOrdnerStatuswerte.Inaktiv, stored.State)
            stored.Name = "Rechnungen"
            again.SystemFolders.MarkAsChanged(stored)
            ' No SaveChanges comes between MarkAsChanged and GetFolders, so the list must already
            ' show the pending name "Rechnungen".
            Assert.Equal({"Rechnungen"}, again.SystemFolders.GetFolders({folder.SystemUID}).Select(Function(f) f.Name))
        End Sub
    End Class
End Namespace
