' Opens state editing for one StatuswerteTypen kind and returns a Boolean outcome.
Imports HumanResourcesEnums

Namespace Common
    Public Interface IEditStatesCommand

        Function EditStates(type As StatuswerteTypen) As Boolean

    End Interface
End Namespace
