Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro.Companyboard
Imports Repositories
Imports Repositories.Common
Imports Repositories.EmployeesAdministration.Employee
Imports Repositories.EmployeesAdministration.Employment
Imports Repositories.Solrotro
Imports ViewModels
Imports ViewModels.Solrotro.Companyboard
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' Family members' properties changed and deleted in the employee administration, and an
    ''' employee's stored address on the company board, on MariaDB.
    ''' </summary>
    Public Class FamilyMemberPropertiesAndCompanyboardTests

        ''' <summary>The employee administration as a host builds it; it keeps the repository it saves.</summary>
        Private Class Host
            ''' <summary>
            ''' Drives EmployeeAdministrationViewModel and CompanyboardDetailViewModel against rows
            ''' stored for each test. Host builds the administration view model with new
            ''' repositories, except for MemberProperties: it keeps that one so a test can save the
            ''' family-member property edits the view model staged there. The first test edits and
            ''' deletes one child's property across three hosts, checking after each step what a
            ''' freshly opened view model shows for both children. It deletes its rows in Finally.
            ''' The second test stores an address and waits until the detail view announces its
            ''' Addresses.
            ''' </summary>
            Public ReadOnly MemberProperties As New EmployeeFamilyMemberPropertyRepository(Contexts.ContextFactory)

            ''' <summary>
            ''' Each call builds a new view model, but every one of them is given this host's
            ''' MemberProperties instance, so a second Open on the same host is where staged but
            ''' unsaved edits are expected to show.
            ''' </summary>
            Public Function Open(employmentUID As Guid) As EmployeeAdministrationViewModel
                Dim f = Contexts.ContextFactory
                Dim viewModel As New EmployeeAdministrationViewModel(New EmploymentRepository(f), New EmployeeRepository(f), New EmployeePhotoRepository(f), New EmployeeAddressRepository(f),
                    New EmployeeContactRepository(f), New EmployeeFamilyMemberRepository(f), MemberProperties, New EmployeeDegreeOfDisabilityRepository(f),
                    New AttributeSkillRepository(f), New AnualDataRepository(f), New TaxDataRepository(f), New ContractDataRepository(f), New WorkingShiftModelRepository(f),
                    New DefaultWorkingTimeExceptionRepository(f), New AttributeSkillRepository(f), New AssignedSettlementModelRepository(f), New DutyStrokeRepository(f),
                    New CompanyRepository(f), New TypesRepository(f), New StatesRepository(f), New Repositories.EmployeesAdministration.Employee.PersonPropertyRepository(f), New PropertyRepository(f),
                    New CompanyAttributeSkillRepository(f), New CompanyEmployeeSortGroupRepository(f), New CompanyEmployeeGroupRepository(f), New CompanyCostCenterRepository(f),
                    New CompanyDefaultWorkingShiftModelRepository(f), New List(Of Guid), New List(Of Guid), New Services.GermanEnumNamesService(), New Rethrowing(),
                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Blocking on the load with Wait lets callers read FamilyMembers and
                ' FamilyMemberProperties as soon as Open returns.
                viewModel.SetEmploymentUIDAsync(employmentUID).Wait()
                Return viewModel
            End Function

            ''' <summary>Selects a family member by first name and gives its properties' values.</summary>
            Public Shared Function ValuesOf(viewModel As EmployeeAdministrationViewModel, firstName As String) As String()
                ' Setting FamilyMember selects the member whose properties FamilyMemberProperties
                ' then lists; Single fails if the first name is missing or appears twice.
                viewModel.FamilyMember = viewModel.FamilyMembers.Single(Function(m) m.FirstName = firstName)
                Return viewModel.FamilyMemberProperties.Select(Function(p) p.Value).ToArray()
            End Function
        End Class

        ''' <summary>
        ''' Two children share one property; one child's is changed, then deleted, and the other's
        ''' stays as stored, also while the change is not saved yet.
        ''' </summary>
        <Fact>
        Public Sub AFamilyMembersPropertyIsChangedAndDeletedWhileAnotherMemberKeepsTheSameProperty()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Lenz", .Vorname = "Jan"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Dim allergy As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Typ = PropertyTyp.Eigenschaft, .Bezeichnung = "Allergie"}
            Dim mia As New ADR_Familienmitglieder With {.FamilienmitgliedUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Vorname = "Mia"}
            Dim tom As New ADR_Familienmitglieder With {.FamilienmitgliedUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Vorname = "Tom"}
            ' The rows sit in one array so Finally can delete the first five (employee,
            ' employment, property and both children) after the two assignments have been removed
            ' by PropertyUID.
            Dim rows As Object() = {employee, employment, allergy, mia, tom,
                New ADR_FamilienmitgliedProperties With {.ZuweisungUID = Guid.NewGuid(), .FamilienmitgliedUID = mia.FamilienmitgliedUID, .PropertyUID = allergy.PropertyUID, .Wert = "Nüsse"},
                New ADR_FamilienmitgliedProperties With {.ZuweisungUID = Guid.NewGuid(), .FamilienmitgliedUID = tom.FamilienmitgliedUID, .PropertyUID = allergy.PropertyUID, .Wert = "Pollen"}}
            For Each row In rows
                Store(row)
            Next
            Try
                Dim host As New Host
                Dim viewModel = host.Open(employment.BeschäftigungUID)
                Assert.Equal({"Nüsse"}, Host.ValuesOf(viewModel, "Mia"))
                ' The new value goes to Mia's selected property and stays staged in
                ' host.MemberProperties until its SaveChanges.
                viewModel.FamilyMemberPropertyValue = "Milch"
                ' A second view model from the same host shows the staged Milch, while Tom's
                ' Pollen, on the same property, stays as stored.
                Dim unsaved = host.Open(employment.BeschäftigungUID)
                Assert.Equal({"Milch"}, Host.ValuesOf(unsaved, "Mia"))
                Assert.Equal({"Pollen"}, Host.ValuesOf(unsaved, "Tom"))
                host.MemberProperties.SaveChanges()

                ' A new host has fresh repositories, so Milch here can only come from the saved
                ' row.
                host = New Host()
                viewModel = host.Open(employment.BeschäftigungUID)
                Assert.Equal({"Milch"}, Host.ValuesOf(viewModel, "Mia"))
                ' DeleteFamilyMemberProperty acts on the property ValuesOf just selected for Mia,
                ' and this host's SaveChanges writes the deletion.
                viewModel.DeleteFamilyMemberProperty()
                host.MemberProperties.SaveChanges()

                viewModel = New Host().Open(employment.BeschäftigungUID)
                Assert.Empty(Host.ValuesOf(viewModel, "Mia"))
                Dim announced As New List(Of String)
                ' The handler is added after Mia is selected, so only announcements raised while
                ' switching to Tom are collected.
                AddHandler viewModel.PropertyChanged, Sub(sender, e) announced.Add(e.PropertyName)
                Assert.Equal({"Pollen"}, Host.ValuesOf(viewModel, "Tom"))
                ' Switching to a member who still has a property is expected to announce
                ' CanDeleteFamilyMemberProperty.
                Assert.Contains(NameOf(viewModel.CanDeleteFamilyMemberProperty), announced)
            Finally
                ' The assignments go first because they hold the UIDs of the property and children
                ' deleted next.
                RemoveRows(Function(c) c.ADR_FamilienmitgliedPropertiesSet, Function(p) p.PropertyUID = allergy.PropertyUID)
                Using context = Contexts.ContextFactory.Invoke()
                    For Each row In rows.Take(5)
                        ' Setting the state of the already built entities to Deleted on a new
                        ' context deletes them by key without loading them first.
                        context.Entry(row).State = System.Data.Entity.EntityState.Deleted
                    Next
                    context.SaveChanges()
                End Using
            End Try
        End Sub

        ''' <summary>An address stored for an employee as the employee administration stores it.</summary>
        <Fact>
        Public Sub CompanyboardDetailShowsTheEmployeesAddress()
            Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Rita", .Name = "Voss"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = person.MitarbeiterUID, .StammbetriebUID = Guid.NewGuid()}
            ' The address is linked to the employee (MitarbeiterUID) with the Mitarbeiter link
            ' type, not to the employment.
            Store(person, employment, New Adressen With {.AdressUID = Guid.NewGuid(), .LinkTyp = AdressLinkTypen.Mitarbeiter, .LinkUID = person.MitarbeiterUID, .Strasse = "Lindenweg 2", .Ort = "Celle"})

            Dim board = New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing).Companyboard
            Dim detail As New CompanyboardDetailViewModel(board)
            ' Addresses is read only after its PropertyChanged announcement has set this event,
            ' not right after the selection call.
            Dim loaded As New Threading.ManualResetEventSlim()
            AddHandler detail.PropertyChanged, Sub(sender, e) If e.PropertyName = NameOf(detail.Addresses) Then loaded.Set()
            ' The filter holds only the employment's fresh home business id, so Single picks this
            ' employment.
            detail.HandleSelectedEmploymentChanged(Nothing, board.GetEmploymentsList(New CompanyBoardFilter With {.Businesses = {employment.StammbetriebUID}}).Single())
            ' Wait returns False if Addresses has not been announced within 10 000 ms.
            Assert.True(loaded.Wait(10000))
            Assert.Equal({"Lindenweg 2"}, detail.Addresses.Select(Function(a) a.Street))
        End Sub

    End Class
End Namespace
