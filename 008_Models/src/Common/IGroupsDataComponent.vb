' Mirrors the categories contract for groups, except that the repository inherits IRepository. It
' reads groups by id, by id list, or by GruppeTypen with getDeleted defaulting to False.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface IGroupsDataComponent

        ReadOnly Property Groups As IGroupsRepository

    End Interface

    Public Interface IGroupsRepository
        Inherits IRepository

        Sub Add(group As Group)
        Sub MarkAsChanged(group As Group)

        Function GetGroup(id As Guid) As Group
        Function GetGroups(type As GruppeTypen, Optional getDeleted As Boolean = False) As IEnumerable(Of Group)
        Function GetGroups(ids As IEnumerable(Of Guid)) As IEnumerable(Of Group)

    End Interface

End Namespace
