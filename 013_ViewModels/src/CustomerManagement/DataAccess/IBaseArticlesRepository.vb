' Repository for base articles that reads one article by id or all of them, adds new ones, marks
' changed ones and writes them with SaveChanges.
Imports System.Collections.Generic
Imports Models.CustomerManagement

Namespace CustomerManagement.DataAccess
    Public Interface IBaseArticlesRepository

        Sub Add(article As BaseArticle)

        Sub MarkAsChanged(article As BaseArticle)

        Sub SaveChanges()

        Function GetArticle(id As Guid) As BaseArticle

        Function GetArticles() As IEnumerable(Of BaseArticle)

    End Interface
End Namespace
