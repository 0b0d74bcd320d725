' Groups the repositories that support work needs: customers, employments, notes, support entries
' with their customer info, states, tasks and contact ways. A single ClearChanges and SaveChanges
' pair covers the whole unit rather than each repository separately.
Namespace Support

    ''' <summary>
    ''' Unit of work to access the support data
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ISupportUnitOfWork

        ReadOnly Property Customers As CustomerManagement.ICustomerListRepository
        ReadOnly Property Employments As Employees.IEmploymentsRepository
        ReadOnly Property Notes As Notes.INotesRepository
        ReadOnly Property SupportEntrys As ISupportEntrysRepository
        ReadOnly Property SupportEntryCustomerInfo As ISupportCustomerInfoRepository
        ReadOnly Property States As Common.IStatesRepository
        ReadOnly Property Tasks As TaskManagement.ITasksRepository
        ReadOnly Property ContactWays As CustomerManagement.IContactWaysRepository

        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
