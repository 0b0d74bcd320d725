' Two sources of an article sale, backed by the Integer values 0 and 1.
Namespace Analysis.ArticleProgress
    Public Enum ArticleSaleSources As Integer
        Contract = 0
        Process = 1
    End Enum
End Namespace
