' Returns one chosen BaseArticle and takes no input.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectBaseArticleCommand

        Function GetBaseArticle() As BaseArticle

    End Interface
End Namespace
