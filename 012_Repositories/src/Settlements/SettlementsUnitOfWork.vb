' Groups the settlement repositories behind one object that builds them all from a single context
' factory and commits their pending changes together. Callers reach each repository through a
' read-only property and record additions, edits and deletions on it. They then call SaveChanges,
' which hands every writable repository the same freshly created context, commits once, and only
' afterwards empties the pending sets through ClearChanges. Thirteen repositories take part in
' saving and clearing; the rest are only exposed through properties and are never saved or cleared
' here. ClearChanges can also be called on its own to discard staged work without touching the
' database.
Option Explicit On
Option Strict On

Imports System.Data.Entity
Imports Lorvator.DataModels
Imports Models.Settlements
Imports Repositories.Assignments
Imports Repositories.Cashbook
Imports Repositories.Common
Imports Repositories.Employees
Imports MoneyAccountsRepository = Repositories.Assignments.MoneyAccountsRepository

Namespace Settlements
Public Class SettlementsUnitOfWork
    Implements ISettlementsUnitOfWork

    ''' <summary>
    ''' Each repository field is assigned once in the constructor and never replaced, so changes a
    ''' caller stages through a property stay on that same instance until SaveChanges or
    ''' ClearChanges runs.
    ''' </summary>
    Private _absenceTypeAssignments As AbsenceTypeAssignmentsRepository

    Private _batches As BatchesRepository

    ''' <summary>
    ''' The Assignments qualifier fixes which BookingAccountsRepository type is meant among the
    ''' imported namespaces, as the import alias does for MoneyAccountsRepository.
    ''' </summary>
    Private _bookingAccounts As Assignments.BookingAccountsRepository

    Private _bookings As BookingsRepository

    Private _businesses As BusinessesRepository

    Private _categories As CategoriesRepository

    Private _companies As CompaniesRepository

    Private _defaultAssignments As ModelDefaultAssignmentsRepository

    Private _departments As DepartmentsRepository

    Private _employmentGroups As EmploymentGroupsRepository

    Private _employments As EmploymentsRepository

    Private _endValueCalculations As EndValueCalculationsRepository

    Private _exportOptions As ExportOptionsRepository

    Private _groups As GroupsRepository

    Private _holidays As HolidaysRepository

    Private _modelResults As ModelResultsRepository

    Private _models As SettlementModelsRepository

    Private _wageElements As ModelWageElementAssignmentsRepository

    Private _moneyAccounts As MoneyAccountsRepository

    Private _surchargeGroups As SurchargeGroupsRepository

    Private _typeAssignments As TypeAssignmentsRepository
    Private _types As TypesRepository

    Private _worktimes As WorktimesRepository

    Private _sourceTypes As SourceTypesRepository

    ''' <summary>
    ''' Kept after construction because SaveChanges creates its own context from it. The
    ''' repositories receive the same factory, and SurchargeGroupsRepository, for one, opens a
    ''' short-lived context per read.
    ''' </summary>
    Private _contextFactory As Func(Of HumanResources.Entities)

    ''' <summary>
    ''' Every property returns the instance built in the constructor, so repeated reads yield the
    ''' same repository together with its staged changes.
    ''' </summary>
    Public ReadOnly Property AbsenceTypeAssignments As IAbsenceTypeAssignmentsRepository _
        Implements ISettlementsUnitOfWork.AbsenceTypeAssignments

        Get
            Return _absenceTypeAssignments
        End Get
    End Property

    Public ReadOnly Property Batches As IBatchesRepository Implements ISettlementsUnitOfWork.Batches
        Get
            Return _batches
        End Get
    End Property

    Public ReadOnly Property BookingAccounts As Global.Models.Assignment.IBookingAccountsRepository _
        Implements ISettlementsUnitOfWork.BookingAccounts

        Get
            Return _bookingAccounts
        End Get
    End Property

    Public ReadOnly Property Bookings As Global.Models.Cashbook.IBookingsRepository Implements ISettlementsUnitOfWork.Bookings
        Get
            Return _bookings
        End Get
    End Property

    Public ReadOnly Property Businesses As Global.Models.Assignment.IBusinessesRepository Implements ISettlementsUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    Public ReadOnly Property Categories As Global.Models.Common.ICategoriesRepository Implements ISettlementsUnitOfWork.Categories
        Get
            Return _categories
        End Get
    End Property

    Public ReadOnly Property Companies As Global.Models.Assignment.ICompaniesRepository Implements ISettlementsUnitOfWork.Companies
        Get
            Return _companies
        End Get
    End Property

    Public ReadOnly Property DefaultAssignments As IModelDefaultAssignmentsRepository _
        Implements ISettlementsUnitOfWork.DefaultAssignments

        Get
            Return _defaultAssignments
        End Get
    End Property

    Public ReadOnly Property Departments As Global.Models.Assignment.IDepartmentsRepository Implements ISettlementsUnitOfWork.Departments
        Get
            Return _departments
        End Get
    End Property

    Public ReadOnly Property EmploymentGroups As Global.Models.Assignment.IEmploymentGroupsRepository _
        Implements ISettlementsUnitOfWork.EmploymentGroups

        Get
            Return _employmentGroups
        End Get
    End Property

    Public ReadOnly Property Employments As Global.Models.Employees.IEmploymentsRepository Implements ISettlementsUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Public ReadOnly Property EndValueCalculations As IEndValueCalculationsRepository _
        Implements ISettlementsUnitOfWork.EndValueCalculations

        Get
            Return _endValueCalculations
        End Get
    End Property

    Public ReadOnly Property ExportOptions As IExportOptionsRepository Implements ISettlementsUnitOfWork.ExportOptions
        Get
            Return _exportOptions
        End Get
    End Property

    Public ReadOnly Property Groups As Global.Models.Common.IGroupsRepository Implements ISettlementsUnitOfWork.Groups
        Get
            Return _groups
        End Get
    End Property

    Public ReadOnly Property Holidays As Global.Models.Common.IHolidaysRepository Implements ISettlementsUnitOfWork.Holidays
        Get
            Return _holidays
        End Get
    End Property

    Public ReadOnly Property ModelResults As IModelResultsRepository Implements ISettlementsUnitOfWork.ModelResults
        Get
            Return _modelResults
        End Get
    End Property

    Public ReadOnly Property Models As ISettlementModelsRepository Implements ISettlementsUnitOfWork.Models
        Get
            Return _models
        End Get
    End Property

    Public ReadOnly Property ModelWageElementAssignments _
        As IModelWageElementAssignmentsRepository _
        Implements ISettlementsUnitOfWork.ModelWageElementAssignments

        Get
            Return _wageElements
        End Get
    End Property

    Public ReadOnly Property MoneyAccounts As Global.Models.Assignment.IMoneyAccountsRepository _
        Implements ISettlementsUnitOfWork.MoneyAccounts

        Get
            Return _moneyAccounts
        End Get
    End Property

    Public ReadOnly Property SurchargeGroups As ISurchargeGroupsRepository _
        Implements ISettlementsUnitOfWork.SurchargeGroups

        Get
            Return _surchargeGroups
        End Get
    End Property

    Public ReadOnly Property TypeAssignments As ITypeAssignmentsRepository _
        Implements ISettlementsUnitOfWork.TypeAssignments

        Get
            Return _typeAssignments
        End Get
    End Property

    Public ReadOnly Property Types As Global.Models.Common.ITypesRepository Implements ISettlementsUnitOfWork.Types
        Get
            Return _types
        End Get
    End Property

    Public ReadOnly Property Worktimes As IWorktimesRepository Implements ISettlementsUnitOfWork.Worktimes
        Get
            Return _worktimes
        End Get
    End Property

    Public ReadOnly Property SourceTypes As ISourceTypesRepository Implements ISettlementsUnitOfWork.SourceTypes
        Get
            Return _sourceTypes
        End Get
    End Property

    ''' <summary>
    ''' Each repository is given the factory itself rather than a shared context. A Nothing factory
    ''' is rejected before any repository is built.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of HumanResources.Entities))
        If contextFactory Is Nothing Then _
            Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
        _absenceTypeAssignments = New AbsenceTypeAssignmentsRepository(contextFactory)
        _batches = New BatchesRepository(contextFactory)
        _bookingAccounts = New Assignments.BookingAccountsRepository(contextFactory)
        _bookings = New BookingsRepository(contextFactory)
        _businesses = New BusinessesRepository(contextFactory)
        _categories = New CategoriesRepository(contextFactory)
        _companies = New CompaniesRepository(contextFactory)
        _defaultAssignments = New ModelDefaultAssignmentsRepository(contextFactory)
        _departments = New DepartmentsRepository(contextFactory)
        _employmentGroups = New EmploymentGroupsRepository(contextFactory)
        _employments = New EmploymentsRepository(contextFactory)
        _endValueCalculations = New EndValueCalculationsRepository(contextFactory)
        _exportOptions = New ExportOptionsRepository(contextFactory)
        _groups = New GroupsRepository(contextFactory)
        _holidays = New HolidaysRepository(contextFactory)
        _modelResults = New ModelResultsRepository(contextFactory)
        _models = New SettlementModelsRepository(contextFactory)
        _moneyAccounts = New MoneyAccountsRepository(contextFactory)
        _sourceTypes = New SourceTypesRepository(contextFactory)
        _surchargeGroups = New SurchargeGroupsRepository(contextFactory)
        _typeAssignments = New TypeAssignmentsRepository(contextFactory)
        _types = New TypesRepository(contextFactory)
        _wageElements = New ModelWageElementAssignmentsRepository(contextFactory)
        _worktimes = New WorktimesRepository(contextFactory)
    End Sub

    ''' <summary>
    ''' Clears exactly the same thirteen repositories that SaveChanges writes. A repository added to
    ''' only one of the two lists would either have its changes never written or never discarded.
    ''' </summary>
    Public Sub ClearChanges() Implements ISettlementsUnitOfWork.ClearChanges
        _absenceTypeAssignments.ClearChanges()
        _batches.ClearChanges()
        _bookings.ClearChanges()
        _defaultAssignments.ClearChanges()
        _endValueCalculations.ClearChanges()
        _exportOptions.ClearChanges()
        _modelResults.ClearChanges()
        _models.ClearChanges()
        _sourceTypes.ClearChanges()
        _surchargeGroups.ClearChanges()
        _typeAssignments.ClearChanges()
        _types.ClearChanges()
        _wageElements.ClearChanges()
    End Sub

    ''' <summary>
    ''' Each repository only stages its inserts, edits and removals on the shared context. Nothing
    ''' reaches the database until the single context.SaveChanges call below.
    ''' </summary>
    Public Sub SaveChanges() Implements ISettlementsUnitOfWork.SaveChanges
        Using context = _contextFactory.Invoke
            ' Opening the connection explicitly keeps one connection open for every query the
            ' repositories run against this context, instead of Entity Framework opening and
            ' closing it per query. Disposing the context at the end of the Using block closes it.
            context.Database.Connection.Open()
            _absenceTypeAssignments.SaveChanges(context)
            _batches.SaveChanges(context)
            _bookings.SaveChanges(context)
            _defaultAssignments.SaveChanges(context)
            _endValueCalculations.SaveChanges(context)
            _exportOptions.SaveChanges(context)
            _models.SaveChanges(context)
            _modelResults.SaveChanges(context)
            _sourceTypes.SaveChanges(context)
            _surchargeGroups.SaveChanges(context)
            _typeAssignments.SaveChanges(context)
            _types.SaveChanges(context)
            _wageElements.SaveChanges(context)
            ' All staged work from every repository is written in this one call, inside Entity
            ' Framework's own transaction.
            context.SaveChanges()

            ' Reached only after the commit succeeds. If anything above throws, the pending sets
            ' are kept, so a later SaveChanges can retry them with a new context.
            ClearChanges()
        End Using
    End Sub

End Class
End Namespace
