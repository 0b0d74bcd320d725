' Declares pin storage and the unit of work that groups it with state, type and employment
' lookups, with its own ClearChanges and SaveChanges. Pins are read through an IQuery filter.
Imports Models.Common
Imports Models.Repositories

Namespace Pins
    ''' <summary>
    ''' Through ILateSavingRepository it also carries LateSaveChanges and the HasLateSaver flag
    ''' besides the plain SaveChanges.
    ''' </summary>
    Public Interface IPinRepository
        Inherits ILateSavingRepository

        Sub Add(pin As Pin)
        Sub Delete(pin As Pin)
        Sub MarkAsChanged(pin As Pin)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetPins(query As IQuery(Of Pin)) As IEnumerable(Of Pin)
    End Interface

    Public Interface IPinUnitOfWork
        ReadOnly Property Pins As IPinRepository
        ReadOnly Property States As IStatesRepository
        ReadOnly Property Typs As ITypesRepository
        ReadOnly Property Employments As EmployeePortal.IEmploymentsRepository

        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
