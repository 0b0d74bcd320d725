Imports System.Configuration
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Support
Imports ViewModels.IO.Commands
Imports ViewModels.Services
Imports ViewModels.Support
Imports Xunit

Namespace DataTests
    ''' <summary>013's support manager on 012's support unit of work on MariaDB.</summary>
    Public Class SupportManagerOnMariaDbTests
        ''' <summary>
        ''' The unit of work handed to the manager that InitializedManager builds; tests call
        ''' SaveChanges on it to write what the manager changed. xUnit creates a new class instance
        ''' for each test, so each test gets its own.
        ''' </summary>
        Private _work As SupportEntryUnitOfWork

        ''' <summary>
        ''' The manager opens with the user's business as its only business filter and a header
        ''' showing the user's nickname.
        ''' </summary>
        <Fact>
        Public Async Function InitializeListsTheEntriesOfTheUsersBusinessAndDepartmentWithTheUsersName() As Task
            Dim businessId = Guid.NewGuid()
            Dim manager = Await InitializedManager(businessId, Nothing)
            Assert.Equal(businessId, manager.FilterBusinesses.Single().Value)
            Assert.Equal("Support (Jana)", manager.HeaderText)
        End Function

        <Fact>
        Public Async Function TheSelectedEntrysRtfTextIsEditedByTheEditorAndSavedThroughTheUnitOfWork() As Task
            ' The fake editor returns the text it is given with a new paragraph appended.
            Dim editor = New InterfaceFake(Of IEditRtfTextCommand)().Answer("EditRtfText", Function(a) a(0).ToString() & "\par Neu gestartet")
            Dim manager = Await InitializedManager(Guid.NewGuid(), editor.Instance)
            manager.SelectedSupportEntry = manager.SupportEntrys.Single()

            ' The selected entry's RTF text goes through the editor and the result replaces it.
            manager.EditRTfText()
            Assert.True(manager.HasChanges)
            _work.SaveChanges()
            Dim stored = New SupportEntryUnitOfWork(Contexts.ContextFactory, New GermanEnumNamesService()).SupportEntrys.GetSupportEntry(manager.SelectedSupportEntry.TaskUID)
            ' The seeded text followed by the appended paragraph.
            Assert.Equal("{\rtf1 Drucker}\par Neu gestartet", stored.RTFText)
        End Function

        <Fact>
        Public Async Function AClearedSettlementDateIsSavedThroughTheUnitOfWork() As Task
            Dim manager = Await InitializedManager(Guid.NewGuid(), Nothing)
            manager.SelectedSupportEntry = manager.SupportEntrys.Single()
            ' The flag goes on before the date, and the date is saved first, so the second save
            ' has a stored date to clear.
            manager.IsSupportEntrySettlementDateSet = True
            manager.SelectedSupportEntrySettlementDate = Date.Today.AddDays(3)
            _work.SaveChanges()

            ' Clearing the flag alone is enough to save a null date.
            manager.IsSupportEntrySettlementDateSet = False
            _work.SaveChanges()
            Dim stored = New SupportEntryUnitOfWork(Contexts.ContextFactory, New GermanEnumNamesService()).SupportEntrys.GetSupportEntry(manager.SelectedSupportEntry.TaskUID)
            Assert.Null(stored.SettlementDate)
        End Function

        <Fact>
        Public Async Function AProjectPickedForTheSelectedEntryIsSavedThroughTheUnitOfWork() As Task
            Dim project As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Netzwerk"}
            Store(project)
            ' The fake picker returns a folder carrying the stored project's UID.
            Dim picker = New InterfaceFake(Of ViewModels.TaskManagement.ISelectProjectCommand)().Answer("SelectProject", Function(a) New Models.TaskManagement.TaskFolder With {.ProjectUID = project.ProjektUID, .Name = "Netzwerk"})
            Dim manager = Await InitializedManager(Guid.NewGuid(), Nothing, picker.Instance)
            manager.SelectedSupportEntry = manager.SupportEntrys.Single()

            manager.SelectSupportEntryProject()
            Assert.True(manager.HasChanges)
            _work.SaveChanges()
            Dim stored = New SupportEntryUnitOfWork(Contexts.ContextFactory, New GermanEnumNamesService()).SupportEntrys.GetSupportEntry(manager.SelectedSupportEntry.TaskUID)
            ' The entry is seeded under another project, so this UID shows the pick was saved.
            Assert.Equal(project.ProjektUID, stored.ProjectUID)
        End Function

        <Fact>
        Public Async Function AnotherCustomerClearsTheOldContactsPhoneOnTheEntryAndItsFollowUp() As Task
            Dim customer As New Models.CustomerManagement.Customer With {.CustomerUID = Guid.NewGuid(), .Name = "Bäckerei Ost"}
            Dim picker = New InterfaceFake(Of ViewModels.CustomerManagement.ISelectCustomerCommand)().Answer("SelectCustomer", Function(a) customer)
            Dim manager = Await InitializedManager(Guid.NewGuid(), Nothing, selectCustomerCommand:=picker.Instance)
            manager.SelectedSupportEntry = manager.SupportEntrys.Single()
            ' The entry already has a contact phone, which choosing another customer must clear.
            manager.SelectedSupportEntry.CustomerContactPartnerPhone = "0711 4711"
            Dim announced As New List(Of String)
            ' Records every property change the manager announces.
            AddHandler manager.PropertyChanged, Sub(s, e) announced.Add(e.PropertyName)

            manager.SelectSupportEntryCustomer()
            ' The manager shows an empty string and announces the property, so a bound view
            ' refreshes.
            Assert.Equal(String.Empty, manager.SelectedSupportEntryCustomerContactPhone)
            Assert.Contains("SelectedSupportEntryCustomerContactPhone", announced)
            ' The follow-up entry takes the new customer, and its contact phone is Nothing.
            manager.AddNewSequelSupportEntry()
            Assert.Equal(customer.CustomerUID, manager.SupportEntrys.Last().CustomerUID)
            Assert.Null(manager.SupportEntrys.Last().CustomerContactPartnerPhone)
        End Function

        ''' <summary>The manager of a user whose business and department hold one support entry.</summary>
        Private Async Function InitializedManager(businessId As Guid, editRtfCommand As IEditRtfTextCommand, Optional selectProjectCommand As ViewModels.TaskManagement.ISelectProjectCommand = Nothing, Optional selectCustomerCommand As ViewModels.CustomerManagement.ISelectCustomerCommand = Nothing) As Task(Of SupportManagerViewModel)
            ' The manager also opens a context by the program's connection name.
            If ConfigurationManager.ConnectionStrings("Entities") Is Nothing Then
                ConfigurationManager.ConnectionStrings.Add(New ConnectionStringSettings("Entities", DataModelsHumanResources.EntitiesTests.ConnectionString(), "System.Data.EntityClient"))
            End If
            ' Fresh business and department IDs make the seeded entry the only one the manager
            ' lists.
            Dim departmentId = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Jana", .Kürzel = "JA"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = businessId, .StammabteilungUID = departmentId}
            Dim project As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Hotline"}
            ' A support task of the user's business and department, created yesterday by the
            ' user's employment.
            Dim entry As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Drucker", .RTFText = "{\rtf1 Drucker}", .Art = HumanResourcesEnums.TaskArten.Support, .ErstelltAm = Date.Today.AddDays(-1),
                .BetriebUID = businessId, .AbteilungUID = departmentId, .ProjektUID = project.ProjektUID, .ErstellerUID = employment.BeschäftigungUID}
            ' The photo row and the business and department rows are stored with the entry.
            Store(employee, employment, project, entry, New ADR_Fotos With {.MitarbeiterUID = employee.MitarbeiterUID},
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Zentrale"}, New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Service"})
            Dim enumNames As New GermanEnumNamesService()
            ' The manager and the test share this unit of work, so the test's SaveChanges writes
            ' the manager's changes.
            _work = New SupportEntryUnitOfWork(Contexts.ContextFactory, enumNames)
            ' The manager gets the user's employment, visibility Jeder and its single business and
            ' department; commands not passed in are Nothing, except the ticket command, which is
            ' a fake.
            Dim manager As New SupportManagerViewModel(Contexts.ContextFactory, New Rethrowing(), enumNames, _work,
                Nothing, selectProjectCommand, selectCustomerCommand, Nothing, editRtfCommand, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New InterfaceFake(Of ViewModels.Tasks.IGenerateTaskTicketCommand)().Instance,
                employment.BeschäftigungUID, HumanResourcesEnums.Sichtbarkeitslevel.Jeder, {businessId}, {departmentId})

            Await manager.InitializeAsync()
            ' Confirms the manager lists exactly the seeded entry before the test goes on.
            Assert.Equal(entry.TaskUID, manager.SupportEntrys.Single().TaskUID)
            Return manager
        End Function
    End Class
End Namespace
