' Opens process article editing and reports the outcome as a Boolean.
Namespace CustomerManagement
    Public Interface IEditProcessArticlesCommand

        Function EditProcessArticles() As Boolean

    End Interface
End Namespace
