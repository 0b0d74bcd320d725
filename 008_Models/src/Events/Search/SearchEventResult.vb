' Wraps a ListEvent as a search hit and adds its Source.
Namespace Events.Search
Public Class SearchEventResult
    Inherits ListEvent

    Public Sub New()

    End Sub

    Public Sub New(listEvent As ListEvent)
        CopyFrom(listEvent)
        ' This is set separately because CopyFrom does not copy EventUID. The argument must not be
        ' Nothing.
        EventUID = listEvent.EventUID
    End Sub

    Public Shared Function Create(listEvent As ListEvent) As SearchEventResult
        Return New SearchEventResult(listEvent)
    End Function

    Public Property Source As UserEmploymentEventSource


End Class
End Namespace
