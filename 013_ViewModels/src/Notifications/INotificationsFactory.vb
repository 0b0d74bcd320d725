' Tracks shown notifications in a settable List and exposes two notification templates,
' NewSupportEntry and Feed. An INotificationActionListener can be logged in to receive toast
' actions. Each notification's display state is recorded by Guid and NotificationType.
Imports System.Collections.Generic
Imports Models.Notifications
Imports ViewModels.Notifications.Templates

Namespace Notifications

Public Interface INotificationsFactory

    ''' <summary>
    ''' Read-write list, so callers can replace it outright or change its contents in place.
    ''' </summary>
    Property ShownNotifications As List(Of Notification)

    ReadOnly Property NewSupportEntry() As IShowNewSupportEntryNotification

    ReadOnly Property Feed As IShowFeedNotification

    'Funktionen

    Sub LoginToToastActionsListener(ByVal Listener As INotificationActionListener)

    ''' <summary>
    ''' Records a notification as shown, together with the NotificationType it was shown as.
    ''' </summary>
    Sub SetNotificationAsShown(ByVal NotificationUID As Guid, ByVal ShownAs As HumanResourcesEnums.NotificationType)

    ''' <summary>
    ''' Records when to remind about the notification again, for the given NotificationType.
    ''' </summary>
    Sub SetNotificationReminder(ByVal NotificationUID As Guid, ByVal ShownAs As HumanResourcesEnums.NotificationType, ByVal RemindAt As Date)

End Interface

End Namespace
