Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' The lists and selections of 013 (open processes, users, locations, assignments, copied
    ''' absences) and the employee administration's repositories on MariaDB, each created as the
    ''' Kernel binds its interface.
    ''' </summary>
    Public Class SelectionsAndListsTests
        ''' <summary>The class the Kernel binds to the interface, given the Kernel's context factory.</summary>
        Private Shared Function Joined(Of TInterface)() As TInterface
            ' The Kernel's bindings map the interface type to a concrete type, and Activator
            ' creates that type with the context factory as its only constructor argument. The
            ' bound class therefore needs a public constructor that accepts the factory, or
            ' creation throws.
            Return CType(Activator.CreateInstance(New DCS.Kernel(Contexts).DataComponentBindings(GetType(TInterface)), Contexts.ContextFactory), TInterface)
        End Function

        <Fact>
        Public Sub ProcessListsShowTheProcessesOfVisibleCustomersByTypeAndPayment()
            ' The visibility row stored below links only the first customer to this business and
            ' department. The second customer has no such row.
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Kontor"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Vertrieb"}
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Bäckerei Holm"}
            Dim hidden As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Nicht sichtbar"}
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Storniert", .Kürzel = "ST"}
            ' Only this process carries a prefix, a suffix and a status. The paid process and the
            ' process of the hidden customer share its numeric type.
            Dim canceled As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .IdPräfix = "R-", .VorgangsNr = 42, .IdSuffix = "/31", .Typ = 6, .Datum = Date.Today, .KundeUID = customer.KundeUID, .StatusUID = state.StatusUID}
            ' This process differs from the canceled one in having a payment date.
            Dim paid As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .VorgangsNr = 43, .Typ = 6, .Datum = Date.Today, .KundeUID = customer.KundeUID, .BezahltAm = Date.Today}
            Dim bill As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .VorgangsNr = 44, .Typ = Vorgangstypen.Rechnung, .Datum = Date.Today, .KundeUID = customer.KundeUID}
            ' Same type as the canceled process, but it belongs to the customer without a
            ' visibility row.
            Dim ofHidden As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .VorgangsNr = 45, .Typ = 6, .Datum = Date.Today, .KundeUID = hidden.KundeUID}
            Store(business, department, customer, hidden, state, canceled, paid, bill, ofHidden,
                  New Kundensichtbarkeiten With {.SichtbarkeitUID = Guid.NewGuid(), .KundeUID = customer.KundeUID, .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID})
            Try
                ' Filtered by the one business and department, Single requires that exactly one of
                ' the four processes remains. The others differ from it in payment, type and
                ' customer visibility respectively.
                Dim list As New ViewModels.CustomerManagement.OpenProcessesViewModel(Joined(Of Models.CustomerManagement.ProcessList.IProcessListRepository)(), New Rethrowing(), {business.BetriebUID}, {department.AbteilungUID})
                list.LoadProcessesAsync().Wait()
                Dim process = list.Processes.Single()
                ' The displayed id joins prefix, number and suffix: "R-", 42 and "/31" give
                ' "R-42/31".
                Assert.Equal("R-42/31", process.ProcessId)
                Assert.Equal("Bäckerei Holm", process.CustomerName)
                ' The state name comes from the status row the process points at.
                Assert.Equal("Storniert", process.StateName)

                ' With every kind switched off except bills, the bill process, which the open list
                ' left out, is now the only one listed.
                Dim bills As New ViewModels.CustomerManagement.ProcessListViewModel(Joined(Of Models.CustomerManagement.ProcessList.IProcessListRepository)(), New Rethrowing(), Nothing) With {
                    .FilterBusinesses = {business.BetriebUID}, .FilterDepartments = {department.AbteilungUID},
                    .ShowBills = True, .ShowDeliveries = False, .ShowDiscounts = False, .ShowOrders = False, .ShowOffers = False}
                bills.LoadProcessesAsync().Wait()
                ' The bill has no prefix or suffix, so its id is just the number as text and CInt
                ' gives 44.
                Assert.Equal(44, CInt(bills.Processes.Single().ProcessId))
            Finally
                ' Processes and the visibility row go before the customers they refer to, and the
                ' department and business go last.
                RemoveRows(Function(c) c.VorgängeSet, Function(x) x.KundeUID = customer.KundeUID OrElse x.KundeUID = hidden.KundeUID)
                RemoveRows(Function(c) c.KundensichtbarkeitenSet, Function(x) x.KundeUID = customer.KundeUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID OrElse x.KundeUID = hidden.KundeUID)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StatusUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub
        <Fact>
        Public Sub LocationIsFoundByItsTownWithItsPartnerAndDeleted()
            Dim partner As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle GmbH"}
            ' A random suffix makes the town unique, so searching by town can only match this
            ' test's location and not rows left behind by other runs.
            Dim town = "Wangen " & Guid.NewGuid().ToString("N")
            Dim hall As New Locations With {.LocationUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle", .PLZ = "88239", .Ort = town, .PartnerUID = partner.KundeUID, .MaximaleGäste = 400}
            ' Same name but a different town and no partner. Searching by town must leave it out.
            Dim elsewhere As New Locations With {.LocationUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle", .PLZ = "88131", .Ort = "Lindau"}
            Store(partner, hall, elsewhere)
            Try
                ' "halle" is only part of the name, so a match needs the search to compare parts
                ' of the description, not the whole name.
                Dim selection As New ViewModels.LocationManagement.SelectLocationViewModel(Joined(Of Models.LocationManagement.ILocationsRepository)(), Nothing, Nothing) With {.SearchDescription = "halle", .SearchTown = town}
                selection.SearchAsync().Wait()
                Dim found = selection.Locations.Single()
                ' The partner name comes from the customer row the location points at, and the
                ' guest count from the location's own maximum.
                Assert.Equal("Stadthalle GmbH", found.Partner)
                Assert.Equal(400, found.MaxGuests)
                selection.SelectedLocation = found
                ' The deletion is followed by saveLocation before a fresh repository is asked for
                ' the row.
                selection.deleteLocation()
                selection.saveLocation()
                Assert.Null(Joined(Of Models.LocationManagement.ILocationsRepository)().GetLocation(hall.LocationUID))
            Finally
                ' Both locations are removed by id, whether or not the deletion worked, and the
                ' partner customer after them.
                RemoveRows(Function(c) c.LocationsSet, Function(x) x.LocationUID = hall.LocationUID OrElse x.LocationUID = elsewhere.LocationUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = partner.KundeUID)
            End Try
        End Sub
        <Fact>
        Public Sub EmploymentsOfAnEmployeeNameTheirBossAndBusinessAndAreSaved()
            Dim lena As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Lena"}
            Dim boss As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Chef"}
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Werk Süd"}
            ' The boss gets an employment of his own. The warehouse employment names it as
            ' superior and the business as home business.
            Dim bossEmployment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = boss.MitarbeiterUID}
            Dim warehouse As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = lena.MitarbeiterUID, .Bezeichnung = "Lager",
                .StammbetriebUID = business.BetriebUID, .VorgesetzterUID = bossEmployment.BeschäftigungUID}
            ' The second employment of the same employee has no boss and no business.
            Dim shipping As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = lena.MitarbeiterUID, .Bezeichnung = "Versand"}
            Store(lena, boss, business, bossEmployment, warehouse, shipping)
            Try
                Dim employments = Joined(Of Models.IEmploymentRepository)()
                ' The call passes one employment id, yet both employments of the employee come
                ' back, so the lookup goes through that employment's employee.
                Dim loaded = employments.GetEmployments(warehouse.BeschäftigungUID)
                Assert.Equal({"Lager", "Versand"}, loaded.Select(Function(x) x.Title).OrderBy(Function(x) x))
                Dim first = loaded.Single(Function(x) x.EmploymentUID = warehouse.BeschäftigungUID)
                Assert.Equal("Lena", first.Employee)
                ' The boss is resolved from the superior employment to its employee's call name,
                ' and the default company from the home business row.
                Assert.Equal("Chef", first.Boss)
                Assert.Equal("Werk Süd", first.DefaultCompany)
                first.Title = "Lager Nord"
                ' The loaded model is marked as changed before saving, so the new title is written
                ' and then read back through a fresh repository.
                employments.MarkAsChanged(first)
                employments.SaveChanges()
                Assert.Equal("Lager Nord", Joined(Of Models.IEmploymentRepository)().GetEmployment(warehouse.BeschäftigungUID).Title)
            Finally
                ' The employments of both employees are removed before the employees they point
                ' to, and the business last.
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.MitarbeiterUID = lena.MitarbeiterUID OrElse x.MitarbeiterUID = boss.MitarbeiterUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = lena.MitarbeiterUID OrElse x.MitarbeiterUID = boss.MitarbeiterUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub

        <Fact>
        Public Sub ShiftModelOfAnEmploymentIsSavedWithItsDefaultModelsTitle()
            Dim fullTime As New FST_Sollschichtenmodelle With {.SollschichtenmodellUID = Guid.NewGuid(), .Bezeichnung = "Vollzeit"}
            Store(fullTime)
            ' No employment row exists for this id; only the shift model row refers to it.
            Dim employmentId = Guid.NewGuid()
            Dim shifts = Joined(Of Models.IWorkingShiftModelRepository)()
            shifts.Add(New Models.EmployeesAdministration.Employment.WorkingShiftModel With {.WorkingShiftModelUID = Guid.NewGuid(), .DefaultWorkingShiftModelUID = fullTime.SollschichtenmodellUID,
                       .EmploymentUID = employmentId, .ValidFrom = #2031-01-01#, .BalanceStart = 2.5F})
            shifts.SaveChanges()
            Try
                Dim loaded = Joined(Of Models.IWorkingShiftModelRepository)().GetEmploymentWorkingShiftModels(employmentId).Single()
                ' The title comes from the default shift model row, and the balance start survives
                ' the round trip as a Single.
                Assert.Equal("Vollzeit", loaded.DefaultWorkingShiftModelTitle)
                Assert.Equal(2.5F, loaded.BalanceStart)
                ' A second lookup by the model's own id returns the same valid-from date.
                Assert.Equal(#2031-01-01#, Joined(Of Models.IWorkingShiftModelRepository)().GetWorkingShiftModel(loaded.WorkingShiftModelUID).ValidFrom)
            Finally
                ' The employment's shift model rows are removed before the default model they
                ' refer to.
                RemoveRows(Function(c) c.ADR_SollschichtenmodelleSet, Function(x) x.BeschäftigungUID = employmentId)
                RemoveRows(Function(c) c.FST_SollschichtenmodelleSet, Function(x) x.SollschichtenmodellUID = fullTime.SollschichtenmodellUID)
            End Try
        End Sub

        <Fact>
        Public Sub SkillOfAnEmployeeIsSavedWithItsCompanySkillsNameAndCategoryAndDeleted()
            Dim licences As New FST_PropertyKategorien With {.PropertyKategorieUID = Guid.NewGuid(), .Bezeichnung = "Führerscheine"}
            ' The property belongs to the category, so a skill that points at the property can
            ' report both names and the property's type.
            Dim forklift As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Bezeichnung = "Stapler", .PropertyKategorieUID = licences.PropertyKategorieUID, .Typ = PropertyTyp.Kompetenz}
            Store(licences, forklift)
            Dim employeeId = Guid.NewGuid()
            Dim skills = Joined(Of Models.EmployeesAdministration.Employee.IAttributeSkillRepository)()
            ' The employee id has no stored employee row. The skill only links it to the company
            ' property.
            skills.Add(New Models.EmployeesAdministration.Employee.AttributeSkill With {.EmployeeAttributeSkillUID = Guid.NewGuid(), .EmployeeUID = employeeId, .CompanyAttributeSkillUID = forklift.PropertyUID, .Value = "B"})
            skills.SaveChanges()
            Try
                Dim again = Joined(Of Models.EmployeesAdministration.Employee.IAttributeSkillRepository)()
                Dim loaded = again.GetEmployeeAttributesSkills(employeeId).Single()
                ' Name, category and type of the company skill are read through the property and
                ' its category, not from the skill row itself.
                Assert.Equal("Stapler", loaded.CompanyAttributeSkillName)
                Assert.Equal("Führerscheine", loaded.CompanyAttributeSkillCategory)
                Assert.Equal(PropertyTyp.Kompetenz, loaded.CompanyAttributeSkillType)
                ' The repository that loaded the skill deletes it, and a fresh repository then
                ' finds none for the employee.
                again.Delete(loaded)
                again.SaveChanges()
                Assert.Empty(Joined(Of Models.EmployeesAdministration.Employee.IAttributeSkillRepository)().GetEmployeeAttributesSkills(employeeId))
            Finally
                ' Removal by employee id also covers the case where the deletion above did not
                ' happen.
                RemoveRows(Function(c) c.ADR_PropertiesSet, Function(x) x.MitarbeiterUID = employeeId)
                RemoveRows(Function(c) c.FST_PropertiesSet, Function(x) x.PropertyUID = forklift.PropertyUID)
                RemoveRows(Function(c) c.FST_PropertyKategorienSet, Function(x) x.PropertyKategorieUID = licences.PropertyKategorieUID)
            End Try
        End Sub

        <Fact>
        Public Sub SignInListsTheActiveUsersOnly()
            ' Eight hex characters of a GUID make a login prefix unique to this run, so the prefix
            ' filter below only sees this test's three users.
            Dim name = "anna." & Guid.NewGuid().ToString("N").Substring(0, 8)
            ' Three users: one active, one inactive, and one active but canceled.
            Store(New FST_Benutzer With {.BenutzerUID = Guid.NewGuid(), .Anmeldename = name, .Aktiv = True},
                  New FST_Benutzer With {.BenutzerUID = Guid.NewGuid(), .Anmeldename = name & ".alt", .Aktiv = False},
                  New FST_Benutzer With {.BenutzerUID = Guid.NewGuid(), .Anmeldename = name & ".storniert", .Aktiv = True, .Storno = True})
            Try
                Dim users = Joined(Of Models.Users.IListUsersRepository)().GetActiveUsers()
                ' Of the three, only the active user that is not canceled is listed, so both
                ' inactive and canceled users are left out.
                Assert.Equal({name}, users.Select(Function(x) x.LoginName).Where(Function(x) x.StartsWith(name)))
            Finally
                ' All three login names start with the prefix, so this removes every row the test
                ' created.
                RemoveRows(Function(c) c.FST_BenutzerSet, Function(x) x.Anmeldename.StartsWith(name))
            End Try
        End Sub

        <Fact>
        Public Sub AssignmentOffersTheBusinessesAndDepartments()
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Filiale West"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Kasse"}
            ' The department is attached through the business's collection, so storing the
            ' business also stores the department and the link between them.
            business.FST_Abteilungen.Add(department)
            Store(business)
            Try
                Dim selection As New ViewModels.Assignments.SelectAssignmentViewModel(Joined(Of Models.Assignment.IAssignmentUnitOfWork)(), New Rethrowing())
                selection.InitializeAsync().Wait()
                Assert.Contains(selection.Businesses, Function(x) x.BusinessUID = business.BetriebUID)
                ' The department lists exactly the one business it was attached to.
                Assert.Equal({business.BetriebUID}, selection.Departments.Single(Function(x) x.DepartmentUID = department.AbteilungUID).Businesses)
            Finally
                ' The business is loaded with its departments so that Clear has entries to remove.
                ' Saving deletes the link rows, and only then can the department and the business
                ' be removed.
                Using context = Contexts.ContextFactory.Invoke()
                    context.FST_BetriebeSet.Include("FST_Abteilungen").Single(Function(x) x.BetriebUID = business.BetriebUID).FST_Abteilungen.Clear()
                    context.SaveChanges()
                End Using
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub
        <Fact>
        Public Sub CopyingAbsencesOffersTheEmploymentsOfTheUsersBusiness()
            ' No business row exists for this id. Two employments use it as home business and a
            ' third uses another random id, and all three belong to the same employee.
            Dim business = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Jonas"}
            Dim user As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = business}
            Dim colleague As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = business}
            Dim elsewhere As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = Guid.NewGuid()}
            Store(employee, user, colleague, elsewhere)
            Try
                ' The view model is opened for the user's employment, and its business decides
                ' which employments are offered.
                Dim copying As New ViewModels.Absences.CopyAbsencesViewModel(Joined(Of Models.Absences.ICopyAbsencesUnitOfWork)(), user.BeschäftigungUID, New Rethrowing())
                copying.InitializeAsync().Wait()
                ' Both employments of the user's business are offered, including the user's own,
                ' and the third is left out. Both sides are sorted because the order of the list
                ' is not fixed.
                Assert.Equal({user.BeschäftigungUID, colleague.BeschäftigungUID}.OrderBy(Function(x) x), copying.Employments.Select(Function(x) x.EmploymentUID).OrderBy(Function(x) x))
            Finally
                ' The employments go before the employee they point to.
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
            End Try
        End Sub
    End Class
End Namespace
