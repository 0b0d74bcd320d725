' Collects the location, customer, customer-address, employment and business repositories behind
' one unit of work, so address handling reaches all five through a single object.
Namespace Addresses
    Public Interface IAddressesUnitOfWork
        ReadOnly Property Locations As LocationManagement.ILocationsRepository
        ReadOnly Property Customers As CustomerManagement.ICustomerListRepository
        ReadOnly Property CustomerAddresses As CustomerManagement.ICustomerAddressesRepository

        ReadOnly Property Employments As Employees.IEmploymentsRepository
        ReadOnly Property Businesses As Assignment.IBusinessesRepository
    End Interface
End Namespace
