' Declares a push notification view model that holds a services factory and a push notification
' command.
#Region " Imports "

Imports Models.Enums
Imports Models
Imports System.Data.Entity
Imports System.Drawing
Imports ViewModels.Services

#End Region

Namespace PushNotifications
  Public Class PushNotificationsViewModel

    Private _services As IServicesFactory
    Private _pushNotificationService As IPushNotificationCommand

    ''' <summary>
    ''' Sets neither field, so both remain Nothing after construction.
    ''' </summary>
    Public Sub New()

    End Sub

  End Class
End Namespace
