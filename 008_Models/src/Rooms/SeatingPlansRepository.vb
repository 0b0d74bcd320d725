' Declares staging of seating plans and reads them by plan ids or per room, for one room id or
' several; a data component exposes the repository.
Imports System.Linq.Expressions

Namespace Rooms
    Public Interface ISeatingPlansDataComponent
        ReadOnly Property SeatingPlans As ISeatingPlansRepository
    End Interface

    Public Interface ISeatingPlansRepository
        Sub Add(plan As SeatingPlan)
        Sub Delete(plan As SeatingPlan)
        Sub MarkAsChanged(plan As SeatingPlan)
        Sub ClearChanges()

        Function GetPlans(ids As IEnumerable(Of Guid)) As IList(Of SeatingPlan)

        Function GetRoomPlans(roomId As Guid) As IList(Of SeatingPlan)
        Function GetRoomPlans(roomIds As IEnumerable(Of Guid)) As IList(Of SeatingPlan)
    End Interface
End Namespace
