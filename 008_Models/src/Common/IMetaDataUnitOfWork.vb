' Groups the state and type repositories in one unit that also inherits IRepository.
Imports Models.Common

Namespace Common

    Public Interface IMetaDataUnitOfWork
        Inherits IRepository

        ReadOnly Property States As IStatesRepository
        ReadOnly Property Types As ITypesRepository

    End Interface

End Namespace
