Imports HumanResourcesEnums
Namespace Notifications
    ''' <summary>
    ''' SetNotificationAsShown and SetNotificationReminder both record the NotificationType the
    ''' notification was shown as. The reminder version also takes the time at which the
    ''' notification comes back.
    ''' </summary>
    Public Interface INotificationRepository

        ''' <summary>
        ''' Alle Mitteilungen eines Mitarbeiters. Entfernt die abgelaufenen und bereits erledigten Mitteilungen.
        ''' </summary>
        Function GetNotifications(employmentUID As Guid) As IEnumerable(Of Notifications.Notification)

        ''' <summary>
        ''' Alle Mitteilungen eines Mitarbeiters für einen bestimmten Zeitraum. Nicht als erledigt markiert aber sowie auch alle erledigten Mitteilungen
        ''' </summary>
        Function GetShownNotifications(employmentUID As Guid, startDate As DateTime, endDate As DateTime) As IEnumerable(Of Notifications.Notification)


        ''' <summary>
        ''' Mitteilung als erledigt markieren
        ''' </summary>
        Sub SetNotificationAsShown(Notification As Notifications.Notification, ShownAs As NotificationType)


        ''' <summary>
        ''' Wiedervorlage für eine Mitteilung setzen
        ''' </summary>
        Sub SetNotificationReminder(Notification As Notifications.Notification, ShownAs As NotificationType, RemindAt As Date)

    End Interface
End Namespace
