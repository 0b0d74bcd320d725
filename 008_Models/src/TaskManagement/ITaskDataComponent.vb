Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf einen Task
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskDataComponent

        ''' <summary>
        ''' Single-property component; ITaskUnitOfWork also has a Tasks property of this type.
        ''' </summary>
        ReadOnly Property Tasks As ITasksRepository


    End Interface

End Namespace
