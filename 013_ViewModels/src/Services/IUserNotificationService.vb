' Shows titled messages. The generic form ties each message to an operation of type T, and
' notification for that operation can be switched on or off.
Namespace Services
    Public Interface IUserNotificationService
        Sub ShowNotification(message As String, title As String)
    End Interface

    Public Interface IUserNotificationService(Of T)
        Sub ShowNotification(operation As T, message As String, title As String)
        Sub SetNotificationState(operation As T, notify As Boolean)
    End Interface
End Namespace
