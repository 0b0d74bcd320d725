' Creates an event from preset values and returns a Boolean result.
Imports Models.Events

Namespace EventManagement.Commands
    Public Interface ICreateEventCommand

#Region "Methods"
        Function CreateEvent(presets As EventCreationPresets) As Boolean
#End Region

    End Interface
End Namespace
