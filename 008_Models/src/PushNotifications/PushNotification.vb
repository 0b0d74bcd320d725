' Carries the target employment's Guid together with a notification's title and text.
Namespace PushNotifications
  Public Class PushNotification
    Public Property EmploymentId As Guid
    Public Property Titel As String
    Public Property Text As String
  End Class
End Namespace
