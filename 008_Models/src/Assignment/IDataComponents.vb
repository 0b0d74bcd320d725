' Splits repository access into four single-property interfaces, so a consumer can require only
' the activities, businesses, companies or departments repository it actually uses.
Namespace Assignment
    Public Interface IActivitiesDataComponent
        ReadOnly Property Activities As IActivitiesRepository
    End Interface

    Public Interface IBusinessDataComponent
        ReadOnly Property Businesses As IBusinessesRepository
    End Interface

    Public Interface ICompaniesDataComponent
        ReadOnly Property Companies As ICompaniesRepository
    End Interface

    Public Interface IDepartmentsDataComponent
        ReadOnly Property Departments As IDepartmentsRepository
    End Interface
End Namespace
