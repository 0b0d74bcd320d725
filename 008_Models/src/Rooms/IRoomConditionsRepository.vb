' Declares staging of room conditions and reads the conditions of one room; a data component
' exposes the repository.
Imports System.Linq.Expressions

Namespace Rooms
    Public Interface IRoomConditionsDataComponent
        ReadOnly Property RoomConditions As IRoomConditionsRepository
    End Interface

    Public Interface IRoomConditionsRepository
        Sub Add(condition As RoomCondition)
        Sub Delete(condition As RoomCondition)
        Sub MarkAsChanged(condition As RoomCondition)
        Sub ClearChanges()

        Function GetRoomConditions(roomId As Guid) As IList(Of RoomCondition)
    End Interface
End Namespace
