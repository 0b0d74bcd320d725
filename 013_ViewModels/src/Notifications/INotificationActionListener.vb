' Callback contract invoked with a notification Guid and an action string when a toast action
' occurs.
Namespace Notifications

Public Interface INotificationActionListener

    Sub OnToastAction(ByVal NotificationUID As Guid, ByVal Action As String)

End Interface

End Namespace
