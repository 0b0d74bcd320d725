' Declares sending a sequence of PushNotification items asynchronously. One overload takes an
' explicit PushNotificationConfiguration and the other takes none.
Imports Models.PushNotifications

Namespace PushNotifications
Public Interface IPushNotificationCommand

    Function SendNotificationsAsync(ByVal config As PushNotificationConfiguration, ByVal notifications As IEnumerable(Of PushNotification)) As Task

    Function SendNotificationsAsync(ByVal notifications As IEnumerable(Of PushNotification)) As Task

End Interface
End Namespace
