' Declares read-only repositories for assignment data, from businesses and departments through
' accounts, cost centers and meetings; none offers a write member. Most lookups take collections
' of Guid ids. Businesses, departments, activities and workplaces pair an id-based getter with a
' GetAll counterpart, sharing the optional deleted flag.
Namespace Assignment
    Public Interface IBusinessesRepository
        ''' <summary>
        ''' Both Optional flags default to False, so a call with only ids passes False for deleted
        ''' and IfContainsAllItemLoadAll.
        ''' </summary>
        Function GetBusinesses(ByVal businessIds As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Business)
        Function GetAllBusinesses(Optional deleted As Boolean = False) As IEnumerable(Of Business)
    End Interface

    Public Interface IDepartmentsRepository
        Function GetDepartments(ByVal departmentIds As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Department)
        Function GetAllDepartments(Optional deleted As Boolean = False) As IEnumerable(Of Department)
        Function GetBusinessDepartments(ByVal businessId As Guid, ByVal departments As IEnumerable(Of Guid)) As IEnumerable(Of Department)
    End Interface

    Public Interface IActivitiesRepository
        ''' <summary>
        ''' Overload resolution picks this form when two id collections are passed; with one
        ''' collection, optionally followed by Booleans, only the next overload fits.
        ''' </summary>
        Function GetActivities(ByVal businessIds As IEnumerable(Of Guid), ByVal departmentIds As IEnumerable(Of Guid), Optional getDeleted As Boolean = False) As IList(Of Activity)
        Function GetActivities(ByVal ids As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Activity)
        Function GetAllActivities(Optional deleted As Boolean = False) As IEnumerable(Of Activity)
    End Interface

    Public Interface IWorkplacesRepository
        Function GetWorkplaces(ByVal businessIds As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), Optional getDeleted As Boolean = False) As IList(Of Workplace)
        Function GetWorkplaces(ByVal ids As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Workplace)
        Function GetAllWorkplaces(Optional deleted As Boolean = False) As IEnumerable(Of Workplace)
    End Interface

    Public Interface IBookingAccountsRepository
        ''' <summary>
        ''' Filters by company ids and a Sichtbarkeitslevel value, with getInactive defaulting to
        ''' False; this Assignment interface is separate from Cashbook.IBookingAccountsRepository of
        ''' the same name.
        ''' </summary>
        Function GetAccounts(ByVal companies As IEnumerable(Of Guid), ByVal visibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel, Optional getInactive As Boolean = False) As IList(Of BookingAccount)
    End Interface

    Public Interface ICostCentersRepository
        ''' <summary>
        ''' The only asynchronous member in this namespace's repositories; callers await the Task to
        ''' get the list.
        ''' </summary>
        Function GetCostCentersAsync(ByVal businesses As IEnumerable(Of Guid)) As Task(Of IList(Of CostCenter))
    End Interface


    Public Interface IEmploymentGroupsRepository
        Function GetGroups(Optional includeDeleted As Boolean = False) As IEnumerable(Of EmploymentGroup)
    End Interface

    Public Interface IMoneyAccountsRepository
        ''' <summary>
        ''' forDay is Nullable(Of Date), so Nothing may be passed instead of a day; the other three
        ''' arguments are required.
        ''' </summary>
        Function GetMoneyAccounts(forDay As Nullable(Of Date), _
                                  businesses As IEnumerable(Of Guid), _
                                  departments As IEnumerable(Of Guid), _
                                  ByVal visibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel) As IEnumerable(Of MoneyAccount)
    End Interface

    Public Interface ICompaniesRepository
        Function GetCompanies(companyIds As IEnumerable(Of Guid)) As IEnumerable(Of Company)
    End Interface

    Public Interface IMeetingsRepository
        ''' <summary>
        ''' Gibt Termine zu einem Mitarbeiter-Zuordnungsverhältnis zurück.
        ''' </summary>
        ''' <param name="employmentId">Die ID des Zuordnungsverhältnisses.</param>
        Function GetEmploymentMeetings(employmentId As Guid) As IList(Of AssignmentMeeting)
    End Interface
End Namespace
