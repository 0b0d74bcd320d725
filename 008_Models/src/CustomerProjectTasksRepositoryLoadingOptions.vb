''' <summary>
''' Declares an empty class with no members, so its instances carry no data.
''' </summary>
Public Class CustomerProjectTasksRepositoryLoadingOptions

End Class
