' Groups availabilities, employments, events, wish types and wishes under one ClearChanges and
' SaveChanges pair.
Imports Models.Events

Namespace Wishes
Public Interface IWishesUnitOfWork

    ReadOnly Property Availabilities As IAvailabilitiesRepository

    ReadOnly Property Employments As IEmploymentsRepository

    ReadOnly Property Events As IEventsRepository

    ReadOnly Property Types As IWishtypesRepository

    ReadOnly Property Wishes As IWishesRepository

    Sub ClearChanges()

    Sub SaveChanges()

End Interface
End Namespace
