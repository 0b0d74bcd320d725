' Returns one chosen ProcessArticle and takes no input.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectProcessArticleCommand

        Function GetArticle() As ProcessArticle

    End Interface
End Namespace
