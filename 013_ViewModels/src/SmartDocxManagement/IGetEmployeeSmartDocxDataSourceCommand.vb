' Declares a command that builds a SmartDocx data source for one employment id.
Imports Models.SmartDocxManagement.DataSources

Namespace SmartDocxManagement
    Public Interface IGetEmployeeSmartDocxDataSourceCommand
        Function GetEmployeeSmartDocxDataSource(employmentUID As Guid) As ISmartDocxSource
    End Interface
End Namespace
