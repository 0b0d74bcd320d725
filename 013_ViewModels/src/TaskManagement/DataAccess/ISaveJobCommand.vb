' Pairs a unit of work, which groups the job, job action and presence repositories behind one
' SaveChanges, with the job repository contract for adding jobs, marking them changed, reading
' jobs, filtered jobs and types, and saving.
Imports Models.TaskManagement

Namespace TaskManagement.DataAccess
    Public Interface IJobsUnitOfWork
        ReadOnly Property Jobs As IJobsRepository
        ReadOnly Property JobActions As IJobActionsRepository
        ReadOnly Property Presences As Employees.DataAccess.IPresencesRepository

        Sub SaveChanges()
    End Interface

    Public Interface IJobsRepository
        Sub Add(job As Job)

        Sub MarkAsChanged(job As Job)

        Function GetJob(jobUID As Guid) As Job
        Function GetJobs(filter As JobsFilter) As IEnumerable(Of Job)
        Function GetTypes() As IEnumerable(Of Models.Common.Type)

        Sub SaveChanges()
    End Interface
End Namespace
