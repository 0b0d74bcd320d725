' Selects a Category and Group pair of the given KategorieTypen and GruppeTypen; both
' empty-allowed flags are optional and default to False.
Imports HumanResourcesEnums
Imports Models.Common

Namespace Common.Commands
    Public Interface ISelectCategoryGroupCommand

        Function GetCategoryAndGroup(ByVal categoryType As KategorieTypen, ByVal groupType As GruppeTypen, Optional emptyCategoryOk As Boolean = False, Optional emptyGroupOk As Boolean = False) As Tuple(Of Category, Group)

    End Interface
End Namespace
