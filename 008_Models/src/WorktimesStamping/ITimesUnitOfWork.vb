Namespace WorktimesStamping
Public Interface ITimesUnitOfWork
    ReadOnly Property Stamping As IWorktimesStampingRepository

    ''' <summary>
    ''' Employees-namespace employments repository, unlike the Feeds one in ISolrotroUnitOfWork.
    ''' </summary>
    ReadOnly Property Employments As Models.Employees.IEmploymentsRepository

    Sub ClearChanges()
    Sub SaveChanges()
End Interface
End Namespace
