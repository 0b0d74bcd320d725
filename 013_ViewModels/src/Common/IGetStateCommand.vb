' Returns one State for the given StatuswerteTypen kind.
Imports HumanResourcesEnums
Imports Models.Common

Namespace Common
    Public Interface IGetStateCommand

        Function GetState(type As StatuswerteTypen) As State

    End Interface
End Namespace
