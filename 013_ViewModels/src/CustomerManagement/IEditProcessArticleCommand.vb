' Edits the process article with the given id and returns nothing.
Namespace CustomerManagement
    Public Interface IEditProcessArticleCommand

        Sub EditArticle(articleId As Guid)

    End Interface
End Namespace
