' Declares getting one business's hours for a given day, returned as an OpeningHoursResult.
Namespace Organization.Commands
Public Interface IGetOpeningHoursCommand

    Function GetBusinessesDayHours(ByVal businessId As Guid, ByVal day As Date) As OpeningHoursResult

End Interface
End Namespace
