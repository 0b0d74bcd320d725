' Declares staging and reads for the seating plans attached to reservations, fetched for one
' reservation id or for several in a single call; a data component exposes the repository.
Imports System.Linq.Expressions

Namespace Rooms
    Public Interface IReservationSeatingPlansDataComponent
        ReadOnly Property ReservationSeatingPlans As IReservationSeatingPlansRepository
    End Interface

    Public Interface IReservationSeatingPlansRepository
        Sub Add(plan As ReservationSeatingPlan)
        Sub Delete(plan As ReservationSeatingPlan)
        Sub MarkAsChanged(plan As ReservationSeatingPlan)
        Sub ClearChanges()

        Function GetReservationPlans(reservationId As Guid) As IList(Of ReservationSeatingPlan)
        Function GetReservationPlans(reservationIds As IEnumerable(Of Guid)) As IList(Of ReservationSeatingPlan)
    End Interface
End Namespace
