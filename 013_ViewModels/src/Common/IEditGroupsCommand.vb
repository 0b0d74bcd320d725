' Opens group editing for one GruppeTypen kind and returns a Boolean outcome.
Imports HumanResourcesEnums

Namespace Common
    Public Interface IEditGroupsCommand

        Function EditGroups(type As GruppeTypen) As Boolean

    End Interface
End Namespace
