' Opens type editing for one TypTypen kind and returns a Boolean outcome.
Imports HumanResourcesEnums

Namespace Common
    Public Interface IEditTypesCommand

        Function EditTypes(type As TypTypen) As Boolean

    End Interface
End Namespace
