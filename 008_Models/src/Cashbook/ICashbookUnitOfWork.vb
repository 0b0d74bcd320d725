' Extends IBookingsUnitOfWork with denominations, matchings, side terminals, split bookings,
' states, templates, types and views, plus assignment, employment and notes repositories. Unlike
' its base, it declares its own ClearChanges and SaveChanges. That gives callers unit-level calls
' next to the per-repository ones.
Imports Models.Common
Imports Models.Repositories

Namespace Cashbook
    Public Interface ICashbookUnitOfWork
        Inherits IBookingsUnitOfWork


        ReadOnly Property Denominations As IDenominationsRepository
        ReadOnly Property DenominationUnits As IDenominationUnitsRepository
        ReadOnly Property Matchings As IMatchingsRepository
        ReadOnly Property SideTerminals As ISideTerminalsRepository
        ''' <summary>
        ''' Split bookings use the generic IGenericRepository(Of SplitBooking) rather than a
        ''' dedicated repository interface like the other members.
        ''' </summary>
        ReadOnly Property SplitBookings As IGenericRepository(Of SplitBooking)
        ReadOnly Property States As IStatesRepository
        ReadOnly Property TemplateSets As IBookingTemplateSetsRepository
        ReadOnly Property Templates As IBookingTemplatesRepository
        ReadOnly Property Types As ITypesRepository
        ReadOnly Property Views As IViewsRepository
        Sub ClearChanges()
        Sub SaveChanges()

        ReadOnly Property Businesses As Assignment.IBusinessesRepository
        ReadOnly Property Employments As Employees.IEmploymentsRepository
        ReadOnly Property Companies As Assignment.ICompaniesRepository
        ReadOnly Property CostCenters As Assignment.ICostCentersRepository
        ReadOnly Property Departments As Assignment.IDepartmentsRepository

        ReadOnly Property Notes As Notes.INotesRepository
    End Interface
End Namespace
