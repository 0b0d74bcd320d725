' Holds two plain string settings, Api and Url, with no logic of its own.
Namespace PushNotifications
  Public Class PushNotificationConfiguration
    Public Property Api As String
    Public Property Url As String
  End Class
End Namespace
