Imports Models.Common

Namespace TaskManagement
    ''' <summary>
    ''' The data components that edit a single task, with the states and types it offers.
    ''' </summary>
    Public Interface IFlatTaskDataComponentSystem
        Inherits IDataComponentSystem, ITaskDataComponent, IStatesDataComponent, ITypesDataComponent
    End Interface
End Namespace
