Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf Aktionen eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskActionsDataComponent

        ''' <summary>
        ''' Exposes only the task action repository, with no save or clear members.
        ''' </summary>
        ReadOnly Property TaskActions As ITaskActionsRepository

    End Interface

End Namespace
