' Opens base article editing and reports the outcome as a Boolean.
Namespace CustomerManagement
    Public Interface IEditBaseArticlesCommand

        Function EditBaseArticles() As Boolean

    End Interface
End Namespace
