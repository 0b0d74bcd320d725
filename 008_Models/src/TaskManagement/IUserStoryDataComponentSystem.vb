Imports Models.Common

Namespace TaskManagement
    ''' <summary>
    ''' The data components that edit and list user stories, with their tasks, states, types and participants.
    ''' </summary>
    Public Interface IUserStoryDataComponentSystem
        Inherits IDataComponentSystem, IUserStoryDataComponent, IFlatTaskDataComponentSystem, Participants.IParticipantsDataComponent
    End Interface
End Namespace
