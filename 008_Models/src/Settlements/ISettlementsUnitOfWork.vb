' Single entry point for settlement work. It bundles, as read-only properties, the repositories a
' settlement run reads and edits, drawn from Settlements and from the Assignment, Cashbook, Common
' and Employees namespaces. Callers reach each repository through this object. A ClearChanges or
' SaveChanges call here acts at the level of the whole unit.
Namespace Settlements

    Public Interface ISettlementsUnitOfWork

        ReadOnly Property AbsenceTypeAssignments As IAbsenceTypeAssignmentsRepository
        ReadOnly Property Batches As IBatchesRepository
        ReadOnly Property BookingAccounts As Assignment.IBookingAccountsRepository
        ReadOnly Property Bookings As Cashbook.IBookingsRepository
        ReadOnly Property Businesses As Assignment.IBusinessesRepository
        ReadOnly Property Categories As Common.ICategoriesRepository
        ReadOnly Property Companies As Assignment.ICompaniesRepository
        ReadOnly Property DefaultAssignments As IModelDefaultAssignmentsRepository
        ReadOnly Property Departments As Assignment.IDepartmentsRepository
        ReadOnly Property EmploymentGroups As Assignment.IEmploymentGroupsRepository
        ReadOnly Property Employments As Employees.IEmploymentsRepository
        ReadOnly Property EndValueCalculations As IEndValueCalculationsRepository
        ReadOnly Property ExportOptions As IExportOptionsRepository
        ReadOnly Property Groups As Common.IGroupsRepository
        ReadOnly Property Holidays As Common.IHolidaysRepository
        ReadOnly Property ModelResults As IModelResultsRepository
        ReadOnly Property Models As ISettlementModelsRepository
        ReadOnly Property ModelWageElementAssignments As IModelWageElementAssignmentsRepository
        ReadOnly Property MoneyAccounts As Assignment.IMoneyAccountsRepository
        ''' <summary>
        ''' SourceTypes and TypeAssignments declare identical members over TypeAssignment, so both
        ''' properties expose the same shape of data.
        ''' </summary>
        ReadOnly Property SourceTypes As ISourceTypesRepository
        ReadOnly Property SurchargeGroups As ISurchargeGroupsRepository
        ReadOnly Property TypeAssignments As ITypeAssignmentsRepository
        ReadOnly Property Types As Common.ITypesRepository
        ''' <summary>
        ''' Worktimes is read-only, because IWorktimesRepository offers only GetWorktime.
        ''' </summary>
        ReadOnly Property Worktimes As IWorktimesRepository

        ''' <summary>
        ''' None of the Settlements-namespace repositories among these properties declares
        ''' SaveChanges itself, so the SaveChanges below is the one a caller has for their queued
        ''' edits.
        ''' </summary>
        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
