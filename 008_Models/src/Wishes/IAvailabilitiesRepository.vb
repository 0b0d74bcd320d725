' Availability records are fetched for one employment and day, for many employments over an
' interval, or for an event. This repository has ClearChanges but no SaveChanges; that call is on
' IWishesUnitOfWork.
Namespace Wishes
Public Interface IAvailabilitiesRepository

    Sub Add(ByVal wish As Availability)

    Sub Delete(ByVal wish As Availability)

    Sub MarkAsChanged(ByVal wish As Availability)

    Sub ClearChanges()

    Function GetAvailability(ByVal employmentId As Guid, ByVal day As DateTime) As Availability

    Function GetAvailabilities(ByVal employmentIds As IEnumerable(Of Guid), ByVal intervalStart As DateTime, ByVal intervalEnd As DateTime) As IList(Of Availability)

    Function GetEventAvailabilities(ByVal eventId As Guid) As IList(Of Availability)

    Function GetEventAvailabilities(ByVal eventId As Guid, ByVal day As DateTime) As IList(Of Availability)

End Interface
End Namespace
