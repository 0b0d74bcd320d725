' Gathers what an info board reads: absences, employees, events, event tops, login codes, plans,
' reservations and states, plus the specialised info-item and presence repositories. Most of these
' are IGenericReadOnlyRepository keyed by Guid. ClearChanges and SaveChanges sit beside them, and
' IsDataSourceAvailable answers with a Boolean.
Imports Models.Assignment
Imports Models.Common
Imports Models.Employees
Imports Models.Events
Imports Models.LoginLogging
Imports Models.Plans
Imports Models.Repositories
Imports Models.Rooms
Imports Models.TaskManagement

Namespace Infoboard

    ''' <summary>
    ''' Unit Of Work für die Auswertungen
    ''' </summary>
    Public Interface IInfoboardUnitOfWork

        ReadOnly Property Absences() As IGenericReadOnlyRepository(Of Absence, Guid)

        ReadOnly Property Departments() As IDepartmentsRepository

        ReadOnly Property Employees() As IGenericReadOnlyRepository(Of Employee, Guid)

        ReadOnly Property Events() As IGenericReadOnlyRepository(Of [Event], Guid)

        ReadOnly Property EventTops() As IGenericReadOnlyRepository(Of EventTop, Guid)

        ReadOnly Property InfoItems() As IInfoItemsRepository

        ReadOnly Property LoginCodes() As IGenericReadOnlyRepository(Of LoginCode, Guid)

        ReadOnly Property Plans() As IGenericReadOnlyRepository(Of Plan, Guid)

        ReadOnly Property Presences() As IPresencesRepository

        ReadOnly Property Reservations() As IGenericReadOnlyRepository(Of ReservedResources, Guid)

        ReadOnly Property States() As IStatesRepository

        ''' <summary>
        ''' Tasks and TaskHistories are the only generic repositories here that are not the
        ''' read-only form. They take one type argument and no key type.
        ''' </summary>
        ReadOnly Property Tasks() As IGenericRepository(Of Task)

        ReadOnly Property TaskHistories() As IGenericRepository(Of TaskHistoryEntry)

        Sub ClearChanges()

        Sub SaveChanges()

        Function IsDataSourceAvailable() As Boolean

    End Interface
End Namespace
