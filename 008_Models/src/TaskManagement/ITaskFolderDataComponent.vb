Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf eine Aufgabenliste
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskFolderDataComponent

        ''' <summary>
        ''' Exposes the folder repository; ITaskUnitOfWork's TaskFolders has the same type.
        ''' </summary>
        ReadOnly Property TaskFolders As ITaskFoldersRepository

    End Interface

End Namespace
