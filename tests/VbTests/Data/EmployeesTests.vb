Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Repositories.Solrotro.Me
Imports ViewModels.Solrotro.Me
Imports Xunit

Namespace DataTests
    ''' <summary>Employees, employments and absences on MariaDB.</summary>
    Public Class EmployeesTests
        ''' <summary>
        ''' Exercises the employment repositories, the portal's absences repository and the
        ''' address-and-contact view model against MariaDB. Each test writes data, reads it back
        ''' through fresh instances, changes it and in some cases deletes it. Every test makes its
        ''' own keys with Guid.NewGuid, and its Finally block removes the rows it left, so the tests
        ''' can share one database.
        ''' </summary>
        <Fact>
        Public Sub EmployeeIsFoundByQueryChangedAndDeleted()
            Dim employees As New Repositories.Employments.EmployeesRepository(Contexts.ContextFactory)
            ' The Guid suffix makes the last name unique, which the cleanup relies on when it
            ' deletes by name.
            Dim employee As New Models.Employments.Employee With {.EmployeeUID = Guid.NewGuid(), .FirstName = "Hanne", .LastName = "Berg " & Guid.NewGuid().ToString("N"), .Gender = Geschlecht.Weiblich, .City = "Lindau"}
            employees.Add(employee)
            employees.SaveChanges()
            Try
                Dim again As New Repositories.Employments.EmployeesRepository(Contexts.ContextFactory)
                ' Query wraps a predicate on the model, and Single fails the test if the lookup
                ' finds no row or more than one.
                Dim loaded = again.GetItems(New Query(Of Models.Employments.Employee)(Function(e) e.EmployeeUID = employee.EmployeeUID)).Single()
                Assert.Equal(employee.LastName, loaded.LastName)
                Assert.Equal(Geschlecht.Weiblich, loaded.Gender)
                loaded.City = "Bregenz"
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                ' Each check builds a new repository instead of reusing the one that saved, so it
                ' reads back what was stored.
                Assert.Equal("Bregenz", New Repositories.Employments.EmployeesRepository(Contexts.ContextFactory).GetItem(employee.EmployeeUID).City)

                again.Delete(loaded)
                again.SaveChanges()
                ' After the delete, GetItem is expected to return Nothing for the missing key
                ' rather than throw.
                Assert.Null(New Repositories.Employments.EmployeesRepository(Contexts.ContextFactory).GetItem(employee.EmployeeUID))
            Finally
                ' By name, so a row saved under another key goes too.
                RemoveRows(Function(c) c.ADRSet, Function(x) x.Name = employee.LastName)
            End Try
        End Sub

        <Fact>
        Public Sub EmploymentIsSavedUnderItsOwnId()
            ' The employee id is random and used nowhere else, so the cleanup can match on it
            ' alone.
            Dim employment As New Models.Employments.Employment With {.EmploymentUID = Guid.NewGuid(), .EmployeeUID = Guid.NewGuid(), .Name = "Küche"}
            Dim employments As New Repositories.Employments.EmploymentsRepository(Contexts.ContextFactory)
            employments.Add(employment)
            employments.SaveChanges()
            Try
                Assert.Equal("Küche", New Repositories.Employments.EmploymentsRepository(Contexts.ContextFactory).GetItem(employment.EmploymentUID).Name)
            Finally
                ' Cleanup matches on the employee id instead of EmploymentUID, so the row goes
                ' even if it was stored under another key.
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.MitarbeiterUID = employment.EmployeeUID)
            End Try
        End Sub

        <Fact>
        Public Sub AbsenceOfAnEmploymentCarriesItsReason()
            ' The reason row is written directly, and the absence refers to it only by
            ' FehlgrundUID. ReasonName and ReasonColor are expected to come from its Bezeichnung
            ' and Farbe.
            Dim reason As New FST_Fehlgründe With {.FehlgrundUID = Guid.NewGuid(), .Bezeichnung = "Urlaub", .Kürzel = "U", .Farbe = 255, .Typ = 1}
            Store(reason)
            Dim employmentId = Guid.NewGuid()
            Dim absences As New Repositories.EmployeePortal.AbsencesRepository(Contexts.ContextFactory)
            Dim absence As New Models.EmployeePortal.Absence With {.AbsenceUID = Guid.NewGuid(), .EmploymentUID = employmentId, .ReasonUID = reason.FehlgrundUID, .Day = #2030-07-01#, .RequestDay = #2030-06-01#, .GroupUID = Guid.NewGuid()}
            absences.Add(absence)
            absences.SaveChanges()
            Try
                ' One query for this employment's absences serves both the lookup and the final
                ' check that the delete left none.
                Dim ofEmployment As New Query(Of Models.EmployeePortal.Absence)(Function(a) a.EmploymentUID = employmentId)
                Dim again As New Repositories.EmployeePortal.AbsencesRepository(Contexts.ContextFactory)
                Dim loaded = again.GetItems(ofEmployment).Single()
                Assert.Equal("Urlaub", loaded.ReasonName)
                Assert.Equal(255, loaded.ReasonColor)
                Assert.Equal(#2030-07-01#, loaded.Day)
                loaded.Day = #2030-07-02#
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                Assert.Equal(#2030-07-02#, New Repositories.EmployeePortal.AbsencesRepository(Contexts.ContextFactory).GetItem(absence.AbsenceUID).Day)

                again.Delete(loaded)
                again.SaveChanges()
                Assert.Empty(New Repositories.EmployeePortal.AbsencesRepository(Contexts.ContextFactory).GetItems(ofEmployment))
            Finally
                ' Only the reason is removed here; the absence itself is deleted inside the Try.
                RemoveRows(Function(c) c.FST_FehlgründeSet, Function(x) x.FehlgrundUID = reason.FehlgrundUID)
            End Try
        End Sub

        <Fact>
        Public Sub OwnContactAndAddressAreSavedThroughTheViewModelAndLoadedAgain()
            ' An employee with one employment is all the view model needs to load, and it has no
            ' contacts or addresses yet.
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Sommer", .Vorname = "Jana", .Rufname = "Jana"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Store(employee, employment)
            Try
                Dim viewModel As New EditAddressesAndContactsViewModel(New AddressesAndContactsUnitOfWork(Contexts.ContextFactory))
                ' Wait blocks until the asynchronous load has finished, so the name can be
                ' checked.
                viewModel.LoadEmploymentData(employment.BeschäftigungUID).Wait()
                Assert.Equal("Sommer", viewModel.FamilyName)
                viewModel.CreateContact()
                viewModel.ContactValue = "0831 5522"
                viewModel.CreateAddress()
                viewModel.AddressStreet = "Seestraße 3"
                viewModel.SaveData()
                ' ChangesMade is expected to be reset once SaveData has written both new entries.
                Assert.False(viewModel.ChangesMade)

                Dim again As New EditAddressesAndContactsViewModel(New AddressesAndContactsUnitOfWork(Contexts.ContextFactory))
                again.LoadEmploymentData(employment.BeschäftigungUID).Wait()
                ' Comparing with one-element arrays shows that the save wrote exactly one contact
                ' and one address for this employee.
                Assert.Equal({"0831 5522"}, again.Contacts.Select(Function(c) c.Value))
                Assert.Equal({"Seestraße 3"}, again.Addresses.Select(Function(a) a.Street))
            Finally
                ' Contacts and addresses are linked by the employee's id, not the employment's,
                ' and are removed before the employment and the employee.
                RemoveRows(Function(c) c.KontaktwegeSet, Function(x) x.LinkUID = employee.MitarbeiterUID)
                RemoveRows(Function(c) c.AdressenSet, Function(x) x.LinkUID = employee.MitarbeiterUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
            End Try
        End Sub
    End Class
End Namespace
