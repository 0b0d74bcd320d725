Imports Models.Assignment
Imports Models.Repositories

Namespace PeriodEndClosing

    ''' <summary>
    ''' Businesses and Departments sit beside the closings in one unit of work.
    ''' </summary>
    Public Interface IPeriodEndClosingUnitOfWork
        Inherits IRepository

        ReadOnly Property PeriodEndClosings As IPeriodEndClosingRepository
        ReadOnly Property Businesses As IBusinessesRepository
        ReadOnly Property Departments As IDepartmentsRepository

    End Interface

    Public Interface IPeriodEndClosingRepository
        Inherits IRepository(Of PeriodEndClosing)

        ''' <summary> 
        ''' Holt alle offenen Jahresabschlüsse für die angegebenen Betriebe (die Abteilungen werden ignoriert) 
        ''' </summary> 
        Function GetPeriodEndClosings(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) _
            As IList(Of PeriodEndClosing)

    End Interface

    ''' <summary>
    ''' The trailing comments record the values 0 and 1, and reordering the members would change
    ''' those values.
    ''' </summary>
    Public Enum PeriodEndClosingState
        'Liste unterteilung gesetzt für den aktuellen Mitarbeiter für das aktuelle Jahr 
        Open             '0 
        Closeds          '1
    End Enum

End Namespace
