' Copies an event's plans, optionally onto a target day; the Nothing default leaves no target day.
Imports Models.Events
Imports Models.Plans

Namespace EventManagement.Commands
    Public Interface ICopyPlansFromEventCommand

        Function GetCopiedPlans(currentEvent As [Event], Optional targetDay? As Date = Nothing) As IList(Of Plan)


    End Interface
End Namespace
