Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf eine User-Story
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IUserStoryDataComponent

        ''' <summary>
        ''' Single-property component exposing only the user story repository.
        ''' </summary>
        ReadOnly Property UserStories As IUserStoryRepository

    End Interface

End Namespace
