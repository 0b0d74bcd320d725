' Creates a LicenseEntry under the license key whose id is passed.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ICreateLicenseEntryCommand

        Function CreateNewEntry(keyId As Guid) As LicenseEntry

    End Interface
End Namespace
