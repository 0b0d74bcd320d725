' Groups the job, job action and presence repositories so their pending changes are committed
' together. Each repository is built from the same context factory. SaveChanges opens one context,
' lets every repository stage its changes on it, commits once, and only then clears each
' repository's pending changes.
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports ViewModels.Employees.DataAccess
Imports ViewModels.TaskManagement.DataAccess

Namespace TaskManagement

    Public Class JobsUnitOfWork
        Implements IJobsUnitOfWork

        Private _contextFactory As Func(Of Entities)

        Private _jobsRepository As JobsRepository
        Private _jobActionsRepository As JobActionsRepository
        Private _presences As Employees.PresencesRepository

        Public ReadOnly Property Jobs As IJobsRepository Implements IJobsUnitOfWork.Jobs
            Get
                Return _jobsRepository
            End Get
        End Property
        Public ReadOnly Property JobActions As IJobActionsRepository Implements IJobsUnitOfWork.JobActions
            Get
                Return _jobActionsRepository
            End Get
        End Property
        Public ReadOnly Property Presences As IPresencesRepository Implements IJobsUnitOfWork.Presences
            Get
                Return _presences
            End Get
        End Property

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory

            _jobsRepository = New JobsRepository(contextFactory)
            _jobActionsRepository = New JobActionsRepository(contextFactory)
            _presences = New Employees.PresencesRepository(contextFactory)
        End Sub

        Public Sub SaveChanges() Implements IJobsUnitOfWork.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection explicitly keeps it open for the whole Using block
                ' instead of letting the context open and close it per operation.
                context.Database.Connection.Open()

                _jobsRepository.SaveChanges(context)
                _jobActionsRepository.SaveChanges(context)
                _presences.SaveChanges(context)

                ' One SaveChanges writes the staged changes of all three repositories in a single
                ' call, so they succeed or fail together.
                context.SaveChanges()

                ' Clearing comes after the commit; an exception above skips it, so every
                ' repository keeps its pending changes.
                _jobsRepository.ClearChanges()
                _jobActionsRepository.ClearChanges()
                _presences.ClearChanges()
            End Using
        End Sub

    End Class

End Namespace
