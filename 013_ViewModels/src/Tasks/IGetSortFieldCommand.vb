' Chooses one sort field, leaving out the sort fields passed as excluded.
Imports Models.TaskManagement

Namespace Tasks
    Public Interface IGetSortFieldCommand
        Function GetTaskField(exclude As IEnumerable(Of Models.TaskManagement.SortFields)) As SortField
    End Interface
End Namespace
