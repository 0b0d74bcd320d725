' Publishes an event's plans, optionally from local plan storage, and returns plan ids paired with
' their statuses.
Imports Models.Plans

Namespace EventManagement.Commands
    Public Interface IPublishEventPlansCommand

        Function PublishPlans(eventId As Guid, Optional localPlans As IPlansLocalStorage = Nothing) As IEnumerable(Of KeyValuePair(Of Guid, HumanResourcesEnums.PlanStatus))
    End Interface
End Namespace
