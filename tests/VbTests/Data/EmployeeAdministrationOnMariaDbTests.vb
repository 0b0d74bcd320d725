Imports System.Reflection
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Repositories.Common
Imports Repositories.EmployeesAdministration.Employee
Imports Repositories.EmployeesAdministration.Employment
Imports Repositories.Solrotro.Me
Imports ViewModels
Imports ViewModels.Holidays
Imports ViewModels.Solrotro.Me
Imports Xunit

Namespace DataTests
    ''' <summary>The employee administration built with 012's repositories on MariaDB.</summary>
    Public Class EmployeeAdministrationOnMariaDbTests

        ''' <summary>
        ''' The repositories a host hands to the view model; it keeps those it saves, and opens
        ''' an employment as the program does.
        ''' </summary>
        Private Class Host
            ''' <summary>
            ''' The host keeps these four repositories in fields, so a test can call SaveChanges on
            ''' the very instances the view model changed; Open builds all the others anew.
            ''' </summary>
            Public ReadOnly Addresses As New EmployeeAddressRepository(Contexts.ContextFactory)
            Public ReadOnly Skills As New AttributeSkillRepository(Contexts.ContextFactory)
            Public ReadOnly Contacts As New EmployeeContactRepository(Contexts.ContextFactory)
            Public ReadOnly AnualDatas As New AnualDataRepository(Contexts.ContextFactory)
            ''' <summary>
            ''' Stays Nothing unless a test sets it; Open passes it to the view model as the holiday
            ''' dialog.
            ''' </summary>
            Public Holidays As IShowCalcHolidayCommand
            ''' <summary>
            ''' One random company id and one department id, passed to the view model by Open and
            ''' used by the skill test for its property.
            ''' </summary>
            Public ReadOnly Companies As New List(Of Guid) From {Guid.NewGuid()}
            Public ReadOnly Departments As New List(Of Guid) From {Guid.NewGuid()}

            ''' <summary>
            ''' Each call builds a new view model over the factory and loads the given employment,
            ''' blocking until loading ends.
            ''' </summary>
            Public Function Open(employmentUID As Guid) As EmployeeAdministrationViewModel
                Dim f = Contexts.ContextFactory
                Dim viewModel As New EmployeeAdministrationViewModel(New EmploymentRepository(f), New EmployeeRepository(f), New EmployeePhotoRepository(f), Addresses,
                    Contacts, New EmployeeFamilyMemberRepository(f), New EmployeeFamilyMemberPropertyRepository(f), New EmployeeDegreeOfDisabilityRepository(f),
                    New AttributeSkillRepository(f), AnualDatas, New TaxDataRepository(f), New ContractDataRepository(f), New WorkingShiftModelRepository(f),
                    New DefaultWorkingTimeExceptionRepository(f), Skills, New AssignedSettlementModelRepository(f), New DutyStrokeRepository(f),
                    New CompanyRepository(f), New TypesRepository(f), New StatesRepository(f), New Repositories.EmployeesAdministration.Employee.PersonPropertyRepository(f), New PropertyRepository(f),
                    New CompanyAttributeSkillRepository(f), New CompanyEmployeeSortGroupRepository(f), New CompanyEmployeeGroupRepository(f), New CompanyCostCenterRepository(f),
                    New CompanyDefaultWorkingShiftModelRepository(f), Companies, Departments, New Services.GermanEnumNamesService(), New Rethrowing(),
                    Holidays, Nothing, Nothing, Nothing, Nothing, Nothing)
                viewModel.SetEmploymentUIDAsync(employmentUID).Wait()
                Return viewModel
            End Function
        End Class

        ''' <summary>
        ''' xUnit creates a new instance of the class for each test, so each test gets its own
        ''' employee and employment ids.
        ''' </summary>
        Private ReadOnly _employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Kranz", .Vorname = "Ole", .Rufname = "Ole"}
        Private ReadOnly _employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = _employee.MitarbeiterUID}

        ''' <summary>Stores the employee and employment with the test's rows and removes them all afterwards.</summary>
        Private Sub WithStored(test As Action, ParamArray rows As Object())
            ' One at a time, so no row holds another and each is removed alone.
            For Each row In New Object() {_employee, _employment}.Concat(rows)
                ' Each row is stored on its own.
                Store(row)
            Next
            Try
                ' The test runs inside Try, so the Finally removes the rows even when an assert
                ' fails.
                test()
            Finally
                ' The employee's addresses and properties by query, so those the test added go too.
                RemoveRows(Function(c) c.AdressenSet, Function(x) x.LinkUID = _employee.MitarbeiterUID)
                ' These deletes select by the employee's id, so rows that the view models saved
                ' during the test are caught as well.
                RemoveRows(Function(c) c.ADR_PropertiesSet, Function(x) x.MitarbeiterUID = _employee.MitarbeiterUID)
                RemoveRows(Function(c) c.KontaktwegeSet, Function(x) x.LinkUID = _employee.MitarbeiterUID)
                Using context = Contexts.ContextFactory.Invoke()
                    ' The test's own rows are marked Deleted in one context. Properties are
                    ' skipped because the query above already removed them, and marking them again
                    ' would ask SaveChanges to delete rows that are gone.
                    For Each row In rows.Where(Function(r) TypeOf r IsNot ADR_Properties)
                        context.Entry(row).State = System.Data.Entity.EntityState.Deleted
                    Next
                    context.SaveChanges()
                End Using
                ' Employment and employee go last, after the rows that refer to them.
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = _employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = _employee.MitarbeiterUID)
            End Try
        End Sub

        <Fact>
        Public Sub AddressesAddedInEitherScreenAreShownInBoth()
            WithStored(
                Sub()
                    Dim host As New Host
                    Dim administration = host.Open(_employment.BeschäftigungUID)
                    ' The address is added and its street set in the administration view model;
                    ' the save goes through the host's address repository, which is the instance
                    ' that view model changed.
                    administration.AddAddress(True, True, True)
                    administration.AddressStreet = "Am Hang 4"
                    host.Addresses.SaveChanges()

                    ' A second screen, built over a unit of work, loads the same employment and
                    ' must list the address saved from the first.
                    Dim own As New EditAddressesAndContactsViewModel(New AddressesAndContactsUnitOfWork(Contexts.ContextFactory))
                    own.LoadEmploymentData(_employment.BeschäftigungUID).Wait()
                    Assert.Equal({"Am Hang 4"}, own.Addresses.Select(Function(a) a.Street))
                    own.CreateAddress()
                    own.AddressStreet = "Seestraße 3"
                    ' The second address is saved from this screen, so a newly opened
                    ' administration must show both.
                    own.SaveData()

                    Dim again = New Host().Open(_employment.BeschäftigungUID)
                    ' The streets are sorted before comparing, so the order the view model lists
                    ' them in does not matter.
                    Assert.Equal({"Am Hang 4", "Seestraße 3"}, again.EmployeeAddresses.Select(Function(a) a.Street).OrderBy(Function(s) s))
                End Sub)
        End Sub

        <Fact>
        Public Sub AnAddedSkillIsSelectedAndTakesTheEdit()
            ' The host is made before WithStored because the skill must carry the host's company
            ' and department ids, the ones Open hands to the view model.
            Dim host As New Host
            Dim skill As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Typ = PropertyTyp.Kompetenz, .Bezeichnung = "Englisch", .BetriebUID = host.Companies(0), .AbteilungUID = host.Departments(0)}
            ' An existing value for the same skill, which must survive the adding of a new one.
            Dim before As New ADR_Properties With {.MitarbeiterPropertyUID = Guid.NewGuid(), .MitarbeiterUID = _employee.MitarbeiterUID, .PropertyUID = skill.PropertyUID, .Wert = "Grundkenntnisse"}
            WithStored(
                Sub()
                    Dim viewModel = host.Open(_employment.BeschäftigungUID)
                    ' AddEmployeeAttributeSkill returns the added item, and the same instance must
                    ' become the selected skill, so the value set next goes to it.
                    Dim added = viewModel.AddEmployeeAttributeSkill(False, True, True)
                    Assert.Same(added, viewModel.EmployeeAttributeSkill)
                    viewModel.AttributeSkillValue = "fließend"
                    ' Saves through the host's skill repository, the instance the view model
                    ' changed.
                    host.Skills.SaveChanges()

                    ' The values are keyed by id, so both the old and the new entry can be checked
                    ' whatever order they are listed in.
                    Dim values = New Host().Open(_employment.BeschäftigungUID).EmployeeAttributesSkills.ToDictionary(Function(s) s.EmployeeAttributeSkillUID, Function(s) s.Value)
                    Assert.Equal("Grundkenntnisse", values(before.MitarbeiterPropertyUID))
                    Assert.Equal("fließend", values(added.EmployeeAttributeSkillUID))
                End Sub, skill, before)
        End Sub

        ''' <summary>
        ''' Properties, family members' properties, the cost centres and groups to choose from and
        ''' the employment's latest shift model are read with the employee.
        ''' </summary>
        <Fact>
        Public Sub StoredPropertiesChoicesAndShiftModelAreLoaded()
            Dim attribute As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Typ = PropertyTyp.Eigenschaft, .Bezeichnung = "Führerschein"}
            Dim skill As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Typ = PropertyTyp.Kompetenz, .Bezeichnung = "Englisch"}
            Dim licence As New ADR_Properties With {.MitarbeiterPropertyUID = Guid.NewGuid(), .MitarbeiterUID = _employee.MitarbeiterUID, .PropertyUID = attribute.PropertyUID, .Wert = "B"}
            Dim english As New ADR_Properties With {.MitarbeiterPropertyUID = Guid.NewGuid(), .MitarbeiterUID = _employee.MitarbeiterUID, .PropertyUID = skill.PropertyUID}
            Dim child As New ADR_Familienmitglieder With {.FamilienmitgliedUID = Guid.NewGuid(), .MitarbeiterUID = _employee.MitarbeiterUID, .Vorname = "Mia"}
            Dim childProperty As New ADR_FamilienmitgliedProperties With {.ZuweisungUID = Guid.NewGuid(), .FamilienmitgliedUID = child.FamilienmitgliedUID, .PropertyUID = attribute.PropertyUID, .Wert = "Allergie"}
            Dim costCenter As New FST_Kostenstellen With {.KostenstelleUID = Guid.NewGuid(), .Bezeichnung = "Verwaltung"}
            Dim group As New FST_Mitarbeitergruppen With {.MitarbeitergruppeUID = Guid.NewGuid(), .Bezeichnung = "Innendienst"}
            Dim sortGroup As New FST_MitarbeiterSortiergruppen With {.MitarbeiterSortiergruppeUID = Guid.NewGuid(), .Bezeichnung = "A-K"}
            Dim earlier As New ADR_Sollschichtenmodelle With {.MitarbeitersollschichtenmodellUID = Guid.NewGuid(), .BeschäftigungUID = _employment.BeschäftigungUID, .SollschichtenmodellUID = Guid.NewGuid(), .GültigAb = #2030-01-01#}
            Dim latest As New ADR_Sollschichtenmodelle With {.MitarbeitersollschichtenmodellUID = Guid.NewGuid(), .BeschäftigungUID = _employment.BeschäftigungUID, .SollschichtenmodellUID = Guid.NewGuid(), .GültigAb = #2031-01-01#}
            WithStored(
                Sub()
                    Dim viewModel = New Host().Open(_employment.BeschäftigungUID)
                    ' Two properties are stored, but only the licence, the one of type
                    ' Eigenschaft, is listed here; the Kompetenz entry is not.
                    Assert.Equal({licence.MitarbeiterPropertyUID}, viewModel.EmployeeProperties.Select(Function(p) p.EmployeeAttributeSkillUID))
                    viewModel.AddProperty()
                    ' AddProperty adds one entry to the list: 1 + 1 = 2.
                    Assert.Equal(2, viewModel.EmployeeProperties.Count)

                    ' The single family member is loaded as the current one, and its stored
                    ' property is shown with it.
                    Assert.Equal(child.FamilienmitgliedUID, viewModel.FamilyMember.FamilyMemberUID)
                    Assert.Equal({"Allergie"}, viewModel.FamilyMemberProperties.Select(Function(p) p.Value))

                    ' Contains rather than equality, since the choices may hold other rows of the
                    ' database too.
                    Assert.Contains(costCenter.KostenstelleUID, viewModel.EmploymentCostCenters.Select(Function(c) c.Value))
                    Assert.Contains(group.MitarbeitergruppeUID, viewModel.EmploymentEmployeeGroups.Select(Function(g) g.Value))
                    Assert.Contains(sortGroup.MitarbeiterSortiergruppeUID, viewModel.EmploymentEmployeeSortGroups.Select(Function(g) g.Value))

                    ' No member shows the shift model; the view model keeps it in this field.
                    Dim shiftModel = GetType(EmployeeAdministrationViewModel).GetField("_workingShiftModel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(viewModel)
                    ' Of the two assignments the one valid from 2031 is later than the one from
                    ' 2030, so it is kept; the compared id is the assignment's own id, not
                    ' SollschichtenmodellUID.
                    Assert.Equal(latest.MitarbeitersollschichtenmodellUID, DirectCast(shiftModel, Models.EmployeesAdministration.Employment.WorkingShiftModel).WorkingShiftModelUID)
                End Sub, attribute, skill, licence, english, child, childProperty, costCenter, group, sortGroup, earlier, latest)
        End Sub

        <Fact>
        Public Sub ACompanysGroupSortGroupAndAttributeAreDeleted()
            Dim group As New FST_Mitarbeitergruppen With {.MitarbeitergruppeUID = Guid.NewGuid(), .Bezeichnung = "Lager"}
            Dim sortGroup As New FST_MitarbeiterSortiergruppen With {.MitarbeiterSortiergruppeUID = Guid.NewGuid(), .Bezeichnung = "L-Z"}
            Dim attribute As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Typ = PropertyTyp.Eigenschaft, .Bezeichnung = "Staplerschein"}
            Store(group, sortGroup, attribute)
            Dim groups As New CompanyEmployeeGroupRepository(Contexts.ContextFactory)
            ' The model passed to Delete carries only the id, which is all the deletion needs to
            ' remove the row.
            groups.Delete(New Models.EmployeesAdministration.Company.EmployeeGroup With {.EmployeeGroupUID = group.MitarbeitergruppeUID})
            groups.SaveChanges()
            Dim sortGroups As New CompanyEmployeeSortGroupRepository(Contexts.ContextFactory)
            sortGroups.Delete(New Models.EmployeesAdministration.Company.EmployeeSortGroup With {.EmployeeSortGroupUID = sortGroup.MitarbeiterSortiergruppeUID})
            sortGroups.SaveChanges()
            Dim attributes As New CompanyAttributeSkillRepository(Contexts.ContextFactory)
            attributes.Delete(New Models.EmployeesAdministration.Company.AttributeSkill With {.AttributeSkillUID = attribute.PropertyUID})
            attributes.SaveChanges()

            ' Find on a fresh context returns Nothing when no row has the key, so each assert
            ' checks that the row is gone.
            Using context = Contexts.ContextFactory.Invoke()
                Assert.Null(context.FST_MitarbeitergruppenSet.Find(group.MitarbeitergruppeUID))
                Assert.Null(context.FST_MitarbeiterSortiergruppenSet.Find(sortGroup.MitarbeiterSortiergruppeUID))
                Assert.Null(context.FST_PropertiesSet.Find(attribute.PropertyUID))
            End Using
        End Sub

        <Fact>
        Public Sub AContactAddedForAnEmployeeWithoutContactsIsStored()
            WithStored(
                Sub()
                    Dim host As New Host
                    ' The employee starts with no contact ways; adding one there must still give a
                    ' contact that the host's repository saves.
                    host.Open(_employment.BeschäftigungUID).AddContact()
                    host.Contacts.SaveChanges()
                    Assert.Single(New Host().Open(_employment.BeschäftigungUID).EmployeeContacts)
                End Sub)
        End Sub

        <Fact>
        Public Sub ADeletedContactStaysGoneWhenAnotherBecomesTheDefault()
            WithStored(
                Sub()
                    ' Two mail contact ways of the employee; the lambda's index makes only the
                    ' first the default.
                    Dim mails = {"ole@kranz.example", "kranz@hafen.example"}.Select(Function(m, i) New Kontaktwege With {.KontaktwegUID = Guid.NewGuid(), .LinkTyp = KontaktLinkTypen.Mitarbeiter,
                        .LinkUID = _employee.MitarbeiterUID, .Typ = KontaktTypen.Mail, .Wert = m, .IstStandard = i = 0}).ToArray()
                    ' The array is stored from inside the test; WithStored's delete of
                    ' KontaktwegeSet by the employee's id removes these rows afterwards.
                    Store(mails)
                    Dim host As New Host
                    Dim viewModel = host.Open(_employment.BeschäftigungUID)
                    viewModel.EmployeeContact = viewModel.EmployeeContacts.Single(Function(c) c.IsStandard)
                    ' The default mail is deleted first, so the other becomes the only one listed
                    ' and can be made the new default.
                    viewModel.DeleteContact()
                    viewModel.EmployeeContact = viewModel.EmployeeContacts.Single()
                    viewModel.SetAsNewDefaultContact()
                    host.Contacts.SaveChanges()
                    Dim stored = New Host().Open(_employment.BeschäftigungUID).EmployeeContacts.Single()
                    ' One row must be stored, and it must be the second mail as default: the
                    ' deleted one does not come back when the default moves.
                    Assert.Equal((mails(1).KontaktwegUID, True), (stored.ContactUID, stored.IsStandard))
                End Sub)
        End Sub

        <Fact>
        Public Sub ANewYearlyEntryOpensTheHolidayDialogForAnEmployeeWithoutContacts()
            WithStored(
                Sub()
                    Dim shown As Models.EmployeesAdministration.Employment.AnualData = Nothing
                    ' The fake answers ShowCalcHolidays by keeping its fifth argument, the yearly
                    ' entry, and returning False.
                    Dim host As New Host With {.Holidays = New InterfaceFake(Of IShowCalcHolidayCommand)().Answer("ShowCalcHolidays",
                        Function(args)
                            shown = DirectCast(args(4), Models.EmployeesAdministration.Employment.AnualData)
                            Return False
                        End Function).Instance}
                    Dim viewModel = host.Open(_employment.BeschäftigungUID)
                    ' Passing Nothing asks for a new yearly entry, which must be handed to the
                    ' dialog with this employment's id.
                    viewModel.AddEditAnualData(Nothing)
                    Assert.Equal(_employment.BeschäftigungUID, shown.EmploymentUID)
                    ' A contact added and selected later leaves the new entry's full-month days alone.
                    viewModel.AddContact()
                    viewModel.ContactVisibilityLevel = Sichtbarkeitslevel.Manager
                    viewModel.AddEditAnualData(Nothing)
                    ' The entry handed to the dialog the second time holds 0 full-month days.
                    Assert.Equal(0, shown.FullMonthFromDays)
                End Sub)
        End Sub

        <Fact>
        Public Sub AnEditedYearlyEntryStoresItsDays()
            ' One stored yearly entry for 2026 with 26 holidays, which the dialog below changes to
            ' 28.
            Dim stored As New ADR_Beschäftigungsjahresdaten With {.BeschäftigungUID = _employment.BeschäftigungUID, .Jahr = 2026, .AnzahlUrlaubstage = 26}
            WithStored(
                Sub()
                    ' The fake changes the entry it is handed and returns True, so the view model
                    ' keeps the edit.
                    Dim host As New Host With {.Holidays = New InterfaceFake(Of IShowCalcHolidayCommand)().Answer("ShowCalcHolidays",
                        Function(args)
                            DirectCast(args(4), Models.EmployeesAdministration.Employment.AnualData).AnualHolidays = 28
                            Return True
                        End Function).Instance}
                    Dim viewModel = host.Open(_employment.BeschäftigungUID)
                    viewModel.AddEditAnualData(viewModel.EmploymentAnualDatas.Single())
                    ' Saves through the host's yearly repository, the instance the view model
                    ' changed.
                    host.AnualDatas.SaveChanges()
                    ' A newly opened view model must read 28 from the database, given as 28.0
                    ' since AnualHolidays holds a Double.
                    Assert.Equal({28.0}, New Host().Open(_employment.BeschäftigungUID).EmploymentAnualDatas.Select(Function(y) y.AnualHolidays))
                End Sub, stored)
        End Sub

        <Fact>
        Public Sub TheEmploymentColourMarksAChangeOnlyWhenItDiffers()
            WithStored(
                Sub()
                    Dim viewModel = New Host().Open(_employment.BeschäftigungUID)
                    ' Setting the colour it already has must not count as a change.
                    viewModel.EmploymentColor = viewModel.EmploymentColor
                    Assert.False(viewModel.HasChanges)
                    ' Teal differs from the stored colour, so this setter marks a change.
                    viewModel.EmploymentColor = Drawing.Color.Teal.ToArgb()
                    Assert.True(viewModel.HasChanges)
                End Sub)
        End Sub
    End Class
End Namespace
