' States are grouped by StatuswerteTypen. Unlike the category, group and type repositories,
' getDeleted has no default here and must always be passed. One overload also filters by an
' integer internal state, and GetDefaultState yields a single state per type.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface IStatesDataComponent
        ReadOnly Property States As IStatesRepository
    End Interface

    Public Interface IStatesRepository
        Sub Add(state As State)
        Sub Delete(state As State)
        Sub MarkAsChanged(state As State)

        Function GetState(Id As System.Guid) As State
        Function GetStates(type As StatuswerteTypen, getDeleted As Boolean) As IEnumerable(Of State)
        Function GetStates(type As StatuswerteTypen, internalState As Integer, getDeleted As Boolean) As IEnumerable(Of State)
        Function GetDefaultState(type As StatuswerteTypen) As State

        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
