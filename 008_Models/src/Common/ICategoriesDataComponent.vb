' Exposes categories through a one-property data component. The repository adds and marks
' categories and saves them with SaveChanges. It reads them by id, by a list of ids, or by
' KategorieTypen with getDeleted defaulting to False.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface ICategoriesDataComponent

        ReadOnly Property Categories As ICategoriesRepository

    End Interface

    Public Interface ICategoriesRepository

        Sub Add(category As Category)
        Sub MarkAsChanged(category As Category)
        Sub SaveChanges()

        Function GetCategory(id As Guid) As Category
        Function GetCategories(type As KategorieTypen, Optional getDeleted As Boolean = False) As IEnumerable(Of Category)
        Function GetCategories(ids As IEnumerable(Of Guid)) As IEnumerable(Of Category)

    End Interface

End Namespace
