' Bundles the repositories a working proof reads: worktimes, absences, employments, model results,
' holidays, batches and settlement models.
Imports Models.Employees
Imports Models.Settlements
Imports Models.Common
Namespace Reports.Settlements

    Public Interface IWorkingProofUnitOfWork
        ''' <summary>
        ''' Qualified with Employees, so this picks that namespace's worktimes repository.
        ''' </summary>
        ReadOnly Property Worktimes As Employees.IWorktimesRepository
        ReadOnly Property Absences As IAbsencesRepository
        ReadOnly Property Employments As IEmploymentsRepository
        ReadOnly Property ModelResults As IModelResultsRepository
        ReadOnly Property Holidays As IHolidaysRepository
        ReadOnly Property Batches As IBatchesRepository
        ReadOnly Property SettlementModels As ISettlementModelsRepository
    End Interface

End Namespace
