' Declares staging of rooms and reads them per business, for one business id or several.
Namespace Rooms
    Public Interface IRoomsRepository
        Sub Add(room As Room)
        Sub Delete(room As Room)
        Sub MarkAsChanged(room As Room)
        Sub ClearChanges()

        Function GetBusinessRooms(businessId As Guid) As IList(Of Room)
        Function GetBusinessRooms(businessIds As IEnumerable(Of Guid)) As IList(Of Room)
    End Interface
End Namespace
