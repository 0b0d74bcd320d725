' Unit of work for simple lists that inherits IRepository. It adds the list and item repositories,
' the category, group and type lookups, and a linked object unit of work.
Namespace SimpleList

    Public Interface ISimpleListUnitOfWork
        Inherits IRepository

        ReadOnly Property SimpleList As ISimpleListRepository
        ReadOnly Property SimpleListItem As ISimpleListItemRepository

        ReadOnly Property Category As Common.ICategoriesRepository
        ReadOnly Property Group As Common.IGroupsRepository
        ReadOnly Property Typ As Common.ITypesRepository
        ReadOnly Property LinkedObject As LinkedObjects.ILinkedObjectUnitOfWork


    End Interface

End Namespace
