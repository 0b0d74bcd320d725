Namespace Rooms
    ''' <summary>
    ''' The data components of a room reservation's task editor.
    ''' </summary>
    Public Interface IRoomsDataComponentSystem
        Inherits TaskManagement.IFlatTaskDataComponentSystem
    End Interface
End Namespace
