' Opens contract article editing and reports the outcome as a Boolean.
Namespace CustomerManagement
    Public Interface IEditContractArticlesCommand

        Function EditContractArticles() As Boolean

    End Interface
End Namespace
