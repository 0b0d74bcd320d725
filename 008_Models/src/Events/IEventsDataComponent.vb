' Exposes the events repository as a single data component property.
Imports System.Linq.Expressions
Imports Models.DCS

Namespace Events
Public Interface IEventsDataComponent

    ReadOnly Property Events() As IEventsRepository

End Interface
End Namespace
