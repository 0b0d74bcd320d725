' Data access for editing process articles. An article is fetched by id, recorded through the add,
' change and delete members and written by SaveChanges, while the category, group and account
' lists supply the values to choose from.
Imports System.Collections.Generic
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.Cashbook

Namespace CustomerManagement.DataAccess
    Public Interface IProcessArticleRepository

        Sub AddChanged(article As Vorgangsartikel)

        Sub Delete(article As Vorgangsartikel)

        Sub AddNew(article As Vorgangsartikel)

        Function GetArticle(articleId As Guid) As Vorgangsartikel

        Function GetCategories() As IEnumerable(Of Category)

        Function GetLorvatorAccounts() As IEnumerable(Of LorvatorAccount)

        Function GetGroups() As IEnumerable(Of Group)

        Sub SaveChanges()

    End Interface
End Namespace
