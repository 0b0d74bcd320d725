Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf Änderungsinformationen eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskHistoryEntriesDataComponent

        ''' <summary>
        ''' Same type as ITaskUnitOfWork.HistoryEntries and IFlatTaskUnitOfWork.History.
        ''' </summary>
        ReadOnly Property TaskHistoryEntries As ITaskHistoryEntriesRepository

    End Interface

End Namespace
