Imports System.Drawing
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.EmployeesAdministration.Employee
Imports ViewModels
Imports ViewModels.Services
Imports Xunit

Namespace Core2

    ''' <summary>
    ''' Builds the employee administration view model with a single in-memory store and checks what
    ''' it derives while it is built and when its properties are set.
    ''' </summary>
    Public Class EmployeeAdministrationTests

        ''' <summary>The stored data the view model reads while it is built; the rest it is not given.</summary>
        Private Class Store
            Implements IAddressRepository, ITypesRepository, IStatesRepository, EmployeesAdministration.Employee.IPersonPropertyRepository, ICompanyDefaultWorkingShiftModelRepository
            ''' <summary>
            ''' Tests fill this list directly. It backs both address lookups.
            ''' </summary>
            Public Addresses As New List(Of Address)
            ''' <summary>
            ''' Tests fill this list directly. It backs both GetTypes overloads.
            ''' </summary>
            Public Types As New List(Of Models.Common.Type)
            ''' <summary>
            ''' Add, Delete and MarkAsChanged are no-ops, so nothing the view model writes is kept.
            ''' </summary>
            Public Sub AddAddress(address As Address) Implements IAddressRepository.Add
            End Sub
            Public Sub DeleteAddress(address As Address) Implements IAddressRepository.Delete
            End Sub
            Public Sub MarkAddress(address As Address) Implements IAddressRepository.MarkAsChanged
            End Sub
            ''' <summary>
            ''' One ClearChanges serves all five interfaces, and SaveChanges below does the same.
            ''' </summary>
            Public Sub ClearChanges() Implements IAddressRepository.ClearChanges, ITypesRepository.ClearChanges, IStatesRepository.ClearChanges, EmployeesAdministration.Employee.IPersonPropertyRepository.ClearChanges, ICompanyDefaultWorkingShiftModelRepository.ClearChanges
            End Sub
            Public Sub SaveChanges() Implements IAddressRepository.SaveChanges, ITypesRepository.SaveChanges, IStatesRepository.SaveChanges, EmployeesAdministration.Employee.IPersonPropertyRepository.SaveChanges, ICompanyDefaultWorkingShiftModelRepository.SaveChanges
            End Sub
            Public Function GetEmployeeAddresses(employeeUID As Guid) As IEnumerable(Of Address) Implements IAddressRepository.GetEmployeeAddresses
                ' A lazy Where over the live list, so addresses added after the call still appear
                ' when the result is enumerated.
                Return Addresses.Where(Function(a) a.EmployeeUID = employeeUID)
            End Function
            Public Function GetAllAddresses() As IEnumerable(Of Address) Implements IAddressRepository.GetAllAddresses
                Return Addresses
            End Function
            ''' <summary>
            ''' Always reports that no new default address was set.
            ''' </summary>
            Public Function SetAsNewDefaultAddress(employeeUID As Guid, addressUID As Guid) As Boolean Implements IAddressRepository.SetAsNewDefaultAddress
                Return False
            End Function
            Public Sub AddType(type As Models.Common.Type) Implements ITypesRepository.Add
            End Sub
            Public Sub DeleteType(type As Models.Common.Type) Implements ITypesRepository.Delete
            End Sub
            Public Sub MarkType(type As Models.Common.Type) Implements ITypesRepository.MarkAsChanged
            End Sub
            ''' <summary>
            ''' Only the type filter is applied. The getDeleted and exclude arguments are ignored.
            ''' </summary>
            Public Function GetTypes(type As TypTypen, Optional getDeleted As Boolean = False, Optional exclude As IEnumerable(Of Guid) = Nothing) As IEnumerable(Of Models.Common.Type) Implements ITypesRepository.GetTypes
                Return Types.Where(Function(t) t.Type = type)
            End Function
            ''' <summary>
            ''' Implements the id-based GetTypes overload over the same list.
            ''' </summary>
            Public Function GetTypesById(ids As IEnumerable(Of Guid)) As IEnumerable(Of Models.Common.Type) Implements ITypesRepository.GetTypes
                Return Types.Where(Function(t) ids.Contains(t.TypeUID))
            End Function
            ''' <summary>
            ''' There is no default type, so the view model gets Nothing here.
            ''' </summary>
            Public Function GetDefaultType(type As TypTypen) As Models.Common.Type Implements ITypesRepository.GetDefaultType
                Return Nothing
            End Function
            Public Sub AddState(state As State) Implements IStatesRepository.Add
            End Sub
            Public Sub DeleteState(state As State) Implements IStatesRepository.Delete
            End Sub
            Public Sub MarkState(state As State) Implements IStatesRepository.MarkAsChanged
            End Sub
            ''' <summary>
            ''' There are no states at all: lookups return Nothing, and lists come back empty.
            ''' </summary>
            Public Function GetState(id As Guid) As State Implements IStatesRepository.GetState
                Return Nothing
            End Function
            Public Function GetStates(type As StatuswerteTypen, getDeleted As Boolean) As IEnumerable(Of State) Implements IStatesRepository.GetStates
                Return New List(Of State)
            End Function
            Public Function GetStatesByInternal(type As StatuswerteTypen, internalState As Integer, getDeleted As Boolean) As IEnumerable(Of State) Implements IStatesRepository.GetStates
                Return New List(Of State)
            End Function
            Public Function GetDefaultState(type As StatuswerteTypen) As State Implements IStatesRepository.GetDefaultState
                Return Nothing
            End Function
            Public Sub AddProperty(personProperty As PersonProperty) Implements EmployeesAdministration.Employee.IPersonPropertyRepository.Add
            End Sub
            Public Sub DeleteProperty(personProperty As PersonProperty) Implements EmployeesAdministration.Employee.IPersonPropertyRepository.Delete
            End Sub
            Public Sub MarkProperty(personProperty As PersonProperty) Implements EmployeesAdministration.Employee.IPersonPropertyRepository.MarkAsChanged
            End Sub
            ''' <summary>
            ''' There are no person properties.
            ''' </summary>
            Public Function GetPersonProperties() As IEnumerable(Of PersonProperty) Implements EmployeesAdministration.Employee.IPersonPropertyRepository.GetPersonProperties
                Return New List(Of PersonProperty)
            End Function
            Public Sub AddModel(model As EmployeesAdministration.Company.DefaultWorkingShiftModel) Implements ICompanyDefaultWorkingShiftModelRepository.Add
            End Sub
            Public Sub DeleteModel(model As EmployeesAdministration.Company.DefaultWorkingShiftModel) Implements ICompanyDefaultWorkingShiftModelRepository.Delete
            End Sub
            Public Sub MarkModel(model As EmployeesAdministration.Company.DefaultWorkingShiftModel) Implements ICompanyDefaultWorkingShiftModelRepository.MarkAsChanged
            End Sub
            ''' <summary>
            ''' There are no company default shift models.
            ''' </summary>
            Public Function GetDefaultWorkingShiftModels() As IEnumerable(Of EmployeesAdministration.Company.DefaultWorkingShiftModel) Implements ICompanyDefaultWorkingShiftModelRepository.GetDefaultWorkingShiftModels
                Return New List(Of EmployeesAdministration.Company.DefaultWorkingShiftModel)
            End Function
        End Class

        ''' <summary>
        ''' The store fills five parameter slots, one for each interface it implements, and every
        ''' other service is Nothing except the German enum-name service. A member that needs one of
        ''' the missing services throws, which the last test relies on.
        ''' </summary>
        Private Shared Function Create(store As Store) As EmployeeAdministrationViewModel
            Return New EmployeeAdministrationViewModel(Nothing, Nothing, Nothing, store, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                       Nothing, store, store, store, Nothing, Nothing, Nothing, Nothing, Nothing, store, Nothing, Nothing, New GermanEnumNamesService(), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Function

        <Fact>
        Public Sub PickListsAndEmploymentHeader_ComeFromTheStoreAndTheEmployment()
            Dim store As New Store
            ' The child type sorts second (SortId 2) and the partner sorts first (SortId 1). They
            ' are added in the opposite order, so the order below must come from SortId.
            Dim child = New Models.Common.Type With {.TypeUID = Guid.NewGuid(), .Name = "Kind", .SortId = 2, .Type = TypTypen.Familienangehörige}
            Dim partner = New Models.Common.Type With {.TypeUID = Guid.NewGuid(), .Name = "Partner", .SortId = 1, .Type = TypTypen.Familienangehörige}
            store.Types.AddRange({child, partner})
            Dim vm = Create(store)

            ' Keys are the TypeUIDs, partner before child, which follows SortId and not insertion
            ' order.
            Assert.Equal({partner.TypeUID, child.TypeUID}, vm.FamilyMemberTypes.Select(Function(t) t.Key))
            ' The child tax exemption list is generated, not read from the store. The test pins
            ' its count at 41 and its last value at 20.0.
            Assert.Equal(41, vm.TaxExemptionsChildren.Count)
            Assert.Equal(20.0, vm.TaxExemptionsChildren.Last().Value)
            ' There is one gender entry for each Geschlecht value.
            Assert.Equal([Enum].GetValues(GetType(Geschlecht)).Length, vm.Genders.Count)

            ' Setting Employment derives the three header values checked below.
            Dim start = New Date(2020, 2, 1)
            vm.Employment = New Models.EmployeesAdministration.Employment.Employment With {.Title = "Service", .EmploymentBegin = start, .Status = Beschäftigungsstatus.MitBeschäftigung, .Color = Color.Red.ToArgb()}
            ' The description is the title, a space, then EmploymentBegin as a short date.
            ' ToShortDateString follows the current culture, so the expected text is built the
            ' same way.
            Assert.Equal("Service " & start.ToShortDateString(), vm.EmploymentDescription)
            ' The state text is the enum service's name for the status, not the enum's own name.
            Assert.Equal(New GermanEnumNamesService().GetName(Beschäftigungsstatus.MitBeschäftigung), vm.EmploymentState)
            ' Compared through ToArgb, because Color equality also compares names, and Color.Red
            ' is a named colour while a colour rebuilt from an ARGB value is not.
            Assert.Equal(Color.Red.ToArgb(), vm.EmploymentHeaderColor.ToArgb())
        End Sub

        <Fact>
        Public Sub AddressZIP_FillsTheTownKnownFromStoredAddresses()
            Dim store As New Store
            store.Addresses.Add(New Address With {.ZIP = "10115", .Town = "Berlin"})
            Dim vm = Create(store)
            vm.EmployeeAddress = New Address()
            ' The town is taken from a stored address with the same ZIP: 10115 gives Berlin.
            vm.AddressZIP = "10115"
            Assert.Equal("Berlin", vm.AddressTown)
        End Sub

        <Fact>
        Public Sub SetEmploymentUIDAsync_ReportsALoadThatThrowsAndKeepsTheShownEmployment()
            ' No employment repository, so the load throws as it does when the store is unreachable.
            Dim vm = Create(New Store)
            ' Result blocks until the load has finished. The failure comes back as False, not as
            ' an exception.
            Assert.False(vm.SetEmploymentUIDAsync(Guid.NewGuid()).Result)
            ' EmploymentUID is still Guid.Empty, so the failed load did not replace the current
            ' employment.
            Assert.Equal(Guid.Empty, vm.EmploymentUID)
        End Sub

    End Class

End Namespace
