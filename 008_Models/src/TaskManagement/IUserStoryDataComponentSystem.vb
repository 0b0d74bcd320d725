Imports Models.Common

Namespace TaskManagement
    ''' <summary>
    ''' The data components that edit and list user stories, with their tasks, states and types.
    ''' </summary>
    Public Interface IUserStoryDataComponentSystem
        Inherits IDataComponentSystem, IUserStoryDataComponent, ITaskDataComponent, IStatesDataComponent, ITypesDataComponent
    End Interface
End Namespace
