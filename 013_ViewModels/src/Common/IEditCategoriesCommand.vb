' Opens category editing for one KategorieTypen kind and returns a Boolean outcome.
Imports HumanResourcesEnums

Namespace Common
    Public Interface IEditCategoriesCommand

        Function EditCategories(type As KategorieTypen) As Boolean

    End Interface
End Namespace
