' Gathers the absence, assignment, performance, stamping-model, type, worktime, plan, correction
' and post repositories. It declares its own ClearChanges and SaveChanges because it does not
' inherit IRepository.
Namespace Worktimes
Public Interface IWorktimesUnitOfWork

    ReadOnly Property Absences As Models.Employees.IAbsencesRepository

    ''' <summary>
    ''' Businesses and Departments use the same Assignment types as ISolrotroUnitOfWork.
    ''' </summary>
    ReadOnly Property Businesses() As Models.Assignment.IBusinessesRepository


    ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository

    ReadOnly Property Performances() As IWorktimePerformancesRepository

    ReadOnly Property StampingModels As Models.Stampingmodel.IStampingModelsRepository

    ReadOnly Property Types As Models.Common.ITypesRepository

    ''' <summary>
    ''' This is Models.Worktimes.IWorktimesRepository, not the Employees one exposed by
    ''' ISolrotroUnitOfWork.
    ''' </summary>
    ReadOnly Property Worktimes() As IWorktimesRepository

    ''' <summary>
    ''' Worktimes.IPlansRepository, read only by plan ids.
    ''' </summary>
    ReadOnly Property Plans As IPlansRepository

    ReadOnly Property CorrectionRequests As Models.Worktimes.CorrectionRequests.ICorrectionRequestsRepository

    ReadOnly Property Posts As Models.Posts.IPostsRepository

    Sub ClearChanges()
    Sub SaveChanges()
End Interface
End Namespace
