' Groups the cashbook repositories behind one interface so callers can stage edits in several of
' them and write them together. Every repository gets the same context factory and keeps its own
' pending inserts and updates in memory. SaveChanges opens one context, has each saving repository
' stage its pending work into it, commits once, and then empties every pending queue. ClearChanges
' discards pending work without writing it.
Imports Models.Cashbook
Imports Lorvator.DataModels.HumanResources

Namespace Cashbook
Public Class CashbookUnitOfWork
    Implements ICashbookUnitOfWork

    Private _bookingAccounts As BookingAccountsRepository

    Private _bookings As BookingsRepository

    Private _businesses As Models.Assignment.IBusinessesRepository

    Private _categoriesRepository As Common.CategoriesRepository

    Private _companies As Assignments.CompaniesRepository

    Private _costCenters As Assignments.CostCentersRepository

    Private _denominations As DenominationsRepository

    Private _denominationUnits As DenominationUnitsRepository

    Private _departments As Assignments.DepartmentsRepository

    Private _employments As Employees.EmploymentsRepository

    Private _lorvatorAccountsRepository As LorvatorAccountsRepository

    Private _groupsRepository As Common.GroupsRepository

    Private _matchings As MatchingsRepository

    Private _moneyAccounts As MoneyAccountsRepository

    Private _notes As Common.NotesRepository

    Private _sideTerminals As SideTerminalsRepository

    Private _splitBookings As SplitBookingsRepository

    Private _states As Common.StatesRepository

    Private _templateSets As BookingTemplateSetsRepository

    Private _templates As BookingTemplatesRepository

    Private _types As Common.TypesRepository

    Private _views As Common.ViewsRepository

    ''' <summary>
    ''' Kept so SaveChanges can build one context that all repositories share; the repositories hold
    ''' the same factory for their own reads.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public ReadOnly Property BookingAccounts As IBookingAccountsRepository Implements ICashbookUnitOfWork.BookingAccounts
        Get
            Return _bookingAccounts
        End Get
    End Property

    Public ReadOnly Property Bookings As IBookingsRepository Implements ICashbookUnitOfWork.Bookings
        Get
            Return _bookings
        End Get
    End Property

    Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements ICashbookUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    Public ReadOnly Property Categories As Models.Common.ICategoriesRepository Implements ICashbookUnitOfWork.Categories
        Get
            Return _categoriesRepository
        End Get
    End Property

    Public ReadOnly Property Companies As Models.Assignment.ICompaniesRepository Implements ICashbookUnitOfWork.Companies
        Get
            Return _companies
        End Get
    End Property

    Public ReadOnly Property CostCenters As Models.Assignment.ICostCentersRepository Implements ICashbookUnitOfWork.CostCenters
        Get
            Return _costCenters
        End Get
    End Property

    Public ReadOnly Property Denominations As IDenominationsRepository Implements ICashbookUnitOfWork.Denominations
        Get
            Return _denominations
        End Get
    End Property

    Public ReadOnly Property DenominationUnits As IDenominationUnitsRepository Implements ICashbookUnitOfWork.DenominationUnits
        Get
            Return _denominationUnits
        End Get
    End Property

    Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements ICashbookUnitOfWork.Departments
        Get
            Return _departments
        End Get
    End Property

    Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements ICashbookUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Public ReadOnly Property LorvatorAccounts As ILorvatorAccountsRepository Implements ICashbookUnitOfWork.LorvatorAccounts
        Get
            Return _lorvatorAccountsRepository
        End Get
    End Property

    Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements ICashbookUnitOfWork.Groups
        Get
            Return _groupsRepository
        End Get
    End Property

    Public ReadOnly Property Matchings As IMatchingsRepository Implements ICashbookUnitOfWork.Matchings
        Get
            Return _matchings
        End Get
    End Property

    Public ReadOnly Property MoneyAccounts As IMoneyAccountsRepository Implements ICashbookUnitOfWork.MoneyAccounts
        Get
            Return _moneyAccounts
        End Get
    End Property

    Public ReadOnly Property Notes As Models.Notes.INotesRepository Implements ICashbookUnitOfWork.Notes
        Get
            Return _notes
        End Get
    End Property

    Public ReadOnly Property SideTerminals As ISideTerminalsRepository Implements ICashbookUnitOfWork.SideTerminals
        Get
            Return _sideTerminals
        End Get
    End Property

    Public ReadOnly Property SplitBookings As Models.Repositories.IGenericRepository(Of SplitBooking) Implements ICashbookUnitOfWork.SplitBookings
        Get
            Return _splitBookings
        End Get
    End Property

    Public ReadOnly Property States As Models.Common.IStatesRepository Implements ICashbookUnitOfWork.States
        Get
            Return _states
        End Get
    End Property

    Public ReadOnly Property TemplateSets As IBookingTemplateSetsRepository Implements ICashbookUnitOfWork.TemplateSets
        Get
            Return _templateSets
        End Get
    End Property

    Public ReadOnly Property Templates As IBookingTemplatesRepository Implements ICashbookUnitOfWork.Templates
        Get
            Return _templates
        End Get
    End Property

    Public ReadOnly Property Types As Models.Common.ITypesRepository Implements ICashbookUnitOfWork.Types
        Get
            Return _types
        End Get
    End Property

    Public ReadOnly Property Views As Models.Common.IViewsRepository Implements ICashbookUnitOfWork.Views
        Get
            Return _views
        End Get
    End Property

    ''' <summary>
    ''' The null check runs before any repository is built, so a missing factory fails before a
    ''' half-built unit of work exists. Every repository receives this one factory instance.
    ''' </summary>
    Public Sub New(ByVal contextFactory As Func(Of Entities))
        MyBase.New()
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
        _bookingAccounts = New BookingAccountsRepository(contextFactory)
        _bookings = New BookingsRepository(contextFactory)
        _businesses = New Assignments.BusinessesRepository(contextFactory)
        _categoriesRepository = New Common.CategoriesRepository(contextFactory)
        _companies = New Assignments.CompaniesRepository(contextFactory)
        _costCenters = New Assignments.CostCentersRepository(contextFactory)
        _denominations = New DenominationsRepository(contextFactory)
        _denominationUnits = New DenominationUnitsRepository(contextFactory)
        _departments = New Assignments.DepartmentsRepository(contextFactory)
        _employments = New Employees.EmploymentsRepository(contextFactory)
        _lorvatorAccountsRepository = New LorvatorAccountsRepository(contextFactory)
        _groupsRepository = New Common.GroupsRepository(contextFactory)
        _matchings = New MatchingsRepository(contextFactory)
        _moneyAccounts = New MoneyAccountsRepository(contextFactory)
        _notes = New Common.NotesRepository(contextFactory)
        _sideTerminals = New SideTerminalsRepository(contextFactory)
        _splitBookings = New SplitBookingsRepository(contextFactory)
        _states = New Common.StatesRepository(contextFactory)
        _templates = New BookingTemplatesRepository(contextFactory)
        _templateSets = New BookingTemplateSetsRepository(contextFactory)
        _types = New Common.TypesRepository(contextFactory)
        _views = New Common.ViewsRepository(contextFactory)
    End Sub

    ''' <summary>
    ''' Each repository's SaveChanges(context) only stages rows into the shared context. Nothing
    ''' reaches the database until the single context.SaveChanges call at the end, so edits spread
    ''' over several repositories go out as one write.
    ''' </summary>
    Public Sub SaveChanges() Implements ICashbookUnitOfWork.SaveChanges
        Using context As Entities = _contextFactory.Invoke()
            ' Opening the connection here keeps it open for the whole Using block. The staging
            ' queries, such as a repository loading the rows it will update, and the final write
            ' all run over this one connection.
            context.Database.Connection.Open()
            ' Only these fourteen repositories are staged. Businesses, Companies, CostCenters,
            ' Departments, Employments, States, Types and Views are not flushed by this method.
            Me._bookingAccounts.SaveChanges(context)
            Me._bookings.SaveChanges(context)
            Me._categoriesRepository.SaveChanges(context)
            Me._denominations.SaveChanges(context)
            Me._denominationUnits.SaveChanges(context)
            Me._lorvatorAccountsRepository.SaveChanges(context)
            Me._groupsRepository.SaveChanges(context)
            Me._matchings.SaveChanges(context)
            Me._moneyAccounts.SaveChanges(context)
            Me._notes.SaveChanges(context)
            Me._sideTerminals.SaveChanges(context)
            Me._splitBookings.SaveChanges(context)
            Me._templates.SaveChanges(context)
            Me._templateSets.SaveChanges(context)
            ' One commit covers everything staged above, and Entity Framework runs it in a single
            ' transaction, so the writes succeed or fail together. If it throws, the clear step
            ' below is skipped and the pending queues stay filled for a retry or an explicit
            ' ClearChanges.
            context.SaveChanges()
            ' Emptied only after a successful commit. Without this, the next save would insert the
            ' same new rows a second time and reapply the old updates.
            Me.ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Touches the same fourteen repositories as SaveChanges. A repository added to one list must
    ''' also be added to the other, or its queue would outlive a save and be written again on the
    ''' next one. It can also be called on its own to drop unsaved edits.
    ''' </summary>
    Public Sub ClearChanges() Implements ICashbookUnitOfWork.ClearChanges
        Me._bookingAccounts.ClearChanges()
        Me._bookings.ClearChanges()
        Me._categoriesRepository.ClearChanges()
        Me._denominations.ClearChanges()
        Me._denominationUnits.ClearChanges()
        Me._lorvatorAccountsRepository.ClearChanges()
        Me._groupsRepository.ClearChanges()
        Me._matchings.ClearChanges()
        Me._moneyAccounts.ClearChanges()
        Me._notes.ClearChanges()
        Me._sideTerminals.ClearChanges()
        Me._splitBookings.ClearChanges()
        Me._templates.ClearChanges()
        Me._templateSets.ClearChanges()
    End Sub
End Class
End Namespace
