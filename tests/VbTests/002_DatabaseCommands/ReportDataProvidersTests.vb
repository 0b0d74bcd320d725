Imports System.IO
Imports DatabaseCommands.Reports.Documents
Imports DatabaseCommands.Reports.Worktimes
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DatabaseCommands
    ''' <summary>
    ''' 002's report data providers on the suite's MariaDB; the documents report reads its files
    ''' from a temp folder through the local document adapter.
    ''' </summary>
    Public Class ReportDataProvidersTests
        ''' <summary>The reporting layer hands in the filters.</summary>
        Private Class Filters
            Implements ViewModels.Reports.IDocumentsFilterResolver, ViewModels.Reports.Worktimes.IApproveWorktimeFilterResolver
            ''' <summary>
            ''' One filter object serves both providers, and each test sets only the property its
            ''' provider reads. SelectedItems holds the attachment ids, boxed as Object. This member
            ''' implements an interface the class does not list itself, so it must come in through
            ''' one of the two listed resolver interfaces.
            ''' </summary>
            Public Property SelectedItems As IEnumerable(Of Object) Implements ViewModels.Reports.ISelectItemsResolver.SelectedItems
            ''' <summary>
            ''' The approve-worktime provider reads only this id. When it is left as Nothing,
            ''' GetData throws ArgumentNullException, as the last assertion of the worktime test
            ''' shows.
            ''' </summary>
            Public Property WorktimeId As Guid? Implements ViewModels.Reports.ISelectedWorktimeResolver.WorktimeId
        End Class

        ''' <summary>
        ''' Builds an attachment linked to an employment in the given base folder, always in the
        ''' subfolder "Verträge". Its title is the file name and its creator id is random. The
        ''' report looks for the file under the base folder's path, then the employment's
        ''' DokumenteOrdner, then Unterordner, then Datei.
        ''' </summary>
        Private Shared Function Attachment(employment As Guid, folder As Guid, file As String) As Anhänge
            Return New Anhänge With {.AnhangUID = Guid.NewGuid(), .LinkUID = employment, .LinkTyp = AnhangLinkTypen.Beschäftigungen, .BasisordnerUID = folder,
                                     .Unterordner = "Verträge", .Datei = file, .Titel = file, .ErstellerUID = Guid.NewGuid(), .ErstelltAm = #2031-05-02#}
        End Function

        <Fact>
        Public Sub DocumentsReportReadsTheFilesInTheirEmploymentsFolder()
            ' A Guid in the folder name keeps runs apart. The Finally block removes the whole
            ' tree, even when an assertion fails.
            Dim root = Path.Combine(Path.GetTempPath(), "documents-report-" & Guid.NewGuid().ToString("N"))
            ' The number is random and at least 100000, so it is unlikely to meet another stored
            ' folder's number. The path map below is keyed by this number and sends it to root, so
            ' the stored Standardwert plays no part in where files are read.
            Dim folder As New Basisordner With {.BasisordnerUID = Guid.NewGuid(), .Nummer = New Random().Next(100000, Integer.MaxValue), .Bezeichnung = "Personalakten", .Standardwert = "P:\"}
            ' DokumenteOrdner is the employment's folder under the base folder, and both
            ' attachment paths pass through it.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .Von = #2030-01-01#, .DokumenteOrdner = "Anna Berg"}
            Dim contract = Attachment(employment.BeschäftigungUID, folder.BasisordnerUID, "vertrag.txt")
            ' This second attachment gets no file on disk, so the report has to cope with a file
            ' that is absent.
            Dim missing = Attachment(employment.BeschäftigungUID, folder.BasisordnerUID, "zeugnis.txt")
            EntityCommandsTests.Store(folder, employment, contract, missing)
            Directory.CreateDirectory(Path.Combine(root, "Anna Berg", "Verträge"))
            ' Only the contract's file is written, at root, then the employment folder, then
            ' "Verträge", then "vertrag.txt", with three bytes.
            File.WriteAllBytes(Path.Combine(root, "Anna Berg", "Verträge", "vertrag.txt"), {1, 2, 3})
            Try
                Dim paths As New EntityCommandsTests.LocalPaths
                ' Maps the base folder's number to the local temp root, so the provider resolves
                ' every attachment under root.
                paths.Paths(folder.Nummer) = root
                ' Both attachment ids are requested. The result is keyed by file name, so two
                ' documents with the same name would make ToDictionary throw.
                Dim documents = New DocumentsDataProvider(AddressOf EntityCommandsTests.NewContext, paths).GetData(New Filters With {.SelectedItems = {contract.AnhangUID, missing.AnhangUID}}).ToDictionary(Function(d) d.Filename)

                ' The file that exists comes back with its bytes and marked as loaded.
                Assert.Equal(New Byte() {1, 2, 3}, documents("vertrag.txt").Data)
                Assert.True(documents("vertrag.txt").DataLoaded)
                ' The absent file still comes back as a document, with no data. It keeps the base
                ' folder path, and that path is what lets the adapter save it in the next step.
                Assert.Null(documents("zeugnis.txt").Data)
                Assert.Equal(root, documents("zeugnis.txt").BasefolderPath)

                ' The adapter stores a document where the report reads it from.
                documents("zeugnis.txt").Data = {4}
                ' The adapter finds the link folder through its own command, built on the same
                ' context factory as the report.
                Dim adapter As New FileCommands.Documents.IO.LocalIODocumentAdapter(New Global.DatabaseCommands.Documents.GetAttachmentLinkFolderCommand(AddressOf EntityCommandsTests.NewContext))
                Assert.True(adapter.Save(documents("zeugnis.txt")))
                ' The bytes land beside the contract, in the same folder the report reads, so a
                ' report and a save round-trip through one path.
                Assert.Equal(New Byte() {4}, File.ReadAllBytes(Path.Combine(root, "Anna Berg", "Verträge", "zeugnis.txt")))
            Finally
                Directory.Delete(root, True)
            End Try
        End Sub

        <Fact>
        Public Sub ApproveWorktimeReportHoldsTheSelectedWorktime()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), workplaceId = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Tom", .Name = "Ost", .Rufname = "Tom", .Kürzel = "TO"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Von = #2030-01-01#}
            Dim worktime As New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .ArbeitsplatzUID = workplaceId, .Buchungsdatum = #2031-08-04#,
                .GerundetVon = #2031-08-04 08:00:00#, .GerundetBis = #2031-08-04 14:00:00#, .GerundetStd = 6, .Notiz = "Inventur"}
            EntityCommandsTests.Store(employee, employment, worktime,
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Markt", .Kürzel = "MA"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Lager", .Kürzel = "LA"},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Rampe", .Kürzel = "RA"})
            Dim provider As New ApproveWorktimeDataProvider(AddressOf EntityCommandsTests.NewContext)

            Dim time = provider.GetData(New Filters With {.WorktimeId = worktime.ZeitUID}).Single()
            Assert.Equal({"Inventur", "Markt", "Rampe"}, {time.Note, time.BusinessName, time.WorkplaceName})
            Assert.Equal(6.0, time.WorkedHours)
            Assert.Throws(Of ArgumentNullException)(Function() provider.GetData(New Filters))
        End Sub
    End Class
End Namespace
