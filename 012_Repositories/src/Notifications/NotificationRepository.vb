Imports System.Data.SqlClient
Imports Models.Notifications
Imports Lorvator.DataModels.HumanResources

Namespace Notifications
    Public Class NotificationRepository
        Implements INotificationRepository

        Private _feedRepository As Feeds.FeedsRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(ContextFactory As Func(Of Entities))
            ' The factory is called for every operation, so a missing factory is rejected here
            ' rather than failing at first use.
            If ContextFactory Is Nothing Then Throw New ArgumentNullException("ContextFactory")
            _contextFactory = ContextFactory
            ' The feed repository gets its contexts from the same factory.
            _feedRepository = New Feeds.FeedsRepository(ContextFactory)
        End Sub

        ''' <summary>
        ''' Gets Notification for one employment, created after Account Creation
        ''' </summary>
        Public Function GetNotifications(employmentUID As Guid) As IEnumerable(Of Notification) Implements INotificationRepository.GetNotifications
            Dim Notifications As List(Of Notification) = New List(Of Notification)
            ' Only feed notifications are gathered.
            Notifications.AddRange(GetFeedNotifications(employmentUID))
            Return Notifications
        End Function

        ''' <summary>
        ''' Sets a Notification as shown or unshown
        ''' </summary>
        Public Sub SetNotificationAsShown(Notification As Notification, ShownAs As HumanResourcesEnums.NotificationType) Implements INotificationRepository.SetNotificationAsShown
            Using db As Entities = _contextFactory.Invoke
                ' Opening the connection here keeps it open for the whole context instead of
                ' reopening it for each command.
                db.Database.Connection.Open()
                ' Log rows are matched by post and employment, not by NotificationUID, so each
                ' employee has one row per post. If several rows match, only the first is changed.
                Dim ProtocollToAlter = db.NotificationsProtokolleSet.FirstOrDefault(Function(s) s.LinkUID = Notification.LinkUID AndAlso s.BeschäftigungUID = Notification.EmploymentUID)
                If ProtocollToAlter IsNot Nothing Then
                    ' Clearing the reminder date stops the row from coming back as a due
                    ' reminder, so the post stays shown. An existing row keeps its first
                    ' type and timestamp, so ShownAs only applies to new rows.
                    ProtocollToAlter.ErneutErinnernAm = Nothing
                Else
                    ' NotificationZeitpunkt takes local time, and the date-range query filters on
                    ' it.
                    db.NotificationsProtokolleSet.Add(New NotificationsProtokolle With {.BeschäftigungUID = Notification.EmploymentUID, .EintragUID = Notification.NotificationUID, .Hinweistyp = ShownAs, .LinkTyp = Notification.LinkTyp, .LinkUID = Notification.LinkUID, .NotificationZeitpunkt = DateTime.Now, .ProgId = 8000})
                End If
                db.SaveChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Sets a Notification reminder
        ''' </summary>
        Public Sub SetNotificationReminder(Notification As Notification, ShownAs As HumanResourcesEnums.NotificationType, RemindAt As Date) Implements INotificationRepository.SetNotificationReminder
            Using db As Entities = _contextFactory.Invoke
                db.Database.Connection.Open()
                Dim ProtocollToAlter = db.NotificationsProtokolleSet.FirstOrDefault(Function(s) s.LinkUID = Notification.LinkUID AndAlso s.BeschäftigungUID = Notification.EmploymentUID)
                If ProtocollToAlter IsNot Nothing Then
                    ' Postponing again overwrites the earlier reminder date but keeps the original
                    ' shown timestamp.
                    ProtocollToAlter.ErneutErinnernAm = RemindAt
                Else
                    db.NotificationsProtokolleSet.Add(New NotificationsProtokolle With {.BeschäftigungUID = Notification.EmploymentUID, .EintragUID = Notification.NotificationUID, .ErneutErinnernAm = RemindAt, .Hinweistyp = ShownAs, .LinkTyp = Notification.LinkTyp, .LinkUID = Notification.LinkUID, .NotificationZeitpunkt = DateTime.Now, .ProgId = 8000})
                End If
                db.SaveChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Gets a list of all Ids of Notifications that were shown or postponed for an employment and for a certain Notificationtype
        ''' </summary>
        ''' <param name="type">Notificationtype</param>
        ''' <param name="employmentUID">Id of employment</param>
        Private Function GetEmploymentShownNotificationIds(type As HumanResourcesEnums.NotificationLinkTyp, employmentUID As Guid) As IEnumerable(Of Guid)
            Using db As Entities = _contextFactory.Invoke
                db.SetAsReadOnly
                db.Database.Connection.Open()
                ' ToList runs the query before the context is disposed. A lazy result would fail
                ' once the Using block ends.
                Return db.NotificationsProtokolleSet.Where(Function(x) x.BeschäftigungUID = employmentUID AndAlso x.LinkTyp = type).Select(Function(x) x.LinkUID).ToList
            End Using
        End Function

        ''' <summary>
        ''' Gets a list of all Ids of Notifications that were shown between a time period for an employment and for a certain Notificationtype
        ''' </summary>
        ''' <param name="type">Notificationtype</param>
        ''' <param name="employmentUID">Id of employment</param>
        Private Function GetEmploymentShownNotificationIds(type As HumanResourcesEnums.NotificationLinkTyp, employmentUID As Guid, startDate As Date, endDate As Date) As IEnumerable(Of Tuple(Of Guid, Date?))
            Using db As Entities = _contextFactory.Invoke
                db.SetAsReadOnly
                db.Database.Connection.Open()
                ' Both bounds are inclusive. An endDate at midnight leaves out entries from later
                ' that day. Rows without a timestamp never match.
                Dim qresult = db.NotificationsProtokolleSet.Where(Function(x) x.BeschäftigungUID = employmentUID AndAlso x.LinkTyp = type AndAlso x.NotificationZeitpunkt.HasValue AndAlso x.NotificationZeitpunkt.Value >= startDate AndAlso x.NotificationZeitpunkt.Value <= endDate).Select(Function(x) New With {x.LinkUID, x.NotificationZeitpunkt}).ToList
                Dim result As List(Of Tuple(Of Guid, Date?)) = New List(Of Tuple(Of Guid, Date?))
                For Each entry In qresult
                    result.Add(New Tuple(Of Guid, Date?)(entry.LinkUID, entry.NotificationZeitpunkt))
                Next
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Gets a list of all Ids of Notifications that reached its time for a reminder for an employment and for a certain Notificationtype
        ''' </summary>
        ''' <param name="type">Notificationtype</param>
        ''' <param name="employmentUID">Id of employment</param>
        Private Function GetEmploymentReminderNotifications(type As HumanResourcesEnums.NotificationLinkTyp, employmentUID As Guid) As IEnumerable(Of Tuple(Of Guid, Guid))
            Using db As Entities = _contextFactory.Invoke
                db.SetAsReadOnly
                db.Database.Connection.Open()
                ' The enum is passed to the query as its Integer value.
                Dim NotificationType As Integer = type
                ' Date.Today is midnight, so a reminder stored as 09:00 today is only due from
                ' tomorrow. Only reminders dated at midnight become due on their own day.
                Dim nowdate As Date = Date.Today
                Dim qresult = db.NotificationsProtokolleSet.Where(Function(x) x.BeschäftigungUID = employmentUID AndAlso x.ErneutErinnernAm.HasValue AndAlso x.ErneutErinnernAm.Value <= nowdate AndAlso x.LinkTyp = NotificationType).Select(Function(x) New With {x.EintragUID, x.LinkUID}).ToList
                Dim result As List(Of Tuple(Of Guid, Guid)) = New List(Of Tuple(Of Guid, Guid))
                For Each entry In qresult
                    result.Add(New Tuple(Of Guid, Guid)(entry.EintragUID, entry.LinkUID))
                Next
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Gets all feeds for an employment that are receivers of the feed
        ''' </summary>
        ''' <param name="employmentUID">Id of employment</param>
        Private Function GetFeedReceiverFeedIds(employmentUID As Guid) As IEnumerable(Of Guid)
            Using db As Entities = _contextFactory.Invoke
                db.SetAsReadOnly
                db.Database.Connection.Open()
                Dim teamUids As List(Of Guid) = New List(Of Guid)
                ' The employment UID is included so posts sent straight to the employee match, as
                ' well as posts sent to the employee's teams.
                teamUids.Add(employmentUID)
                teamUids.AddRange(db.ADR_TeamZuordnungenSet.Where(Function(s) s.BeschäftigungUID = employmentUID).Select(Function(s) s.TeamUID).Distinct.ToList)

                Return db.EmpfängerSet.Where(Function(x) x.LinkType = HumanResourcesEnums.EmpfängerLinkTypen.Feed AndAlso teamUids.Contains(x.EmpfängerUID)).Select(Function(x) x.LinkUID).ToList
            End Using
        End Function

        ''' <summary>
        ''' Creates all Notifications that are created after Account creation for one Employment
        ''' </summary>
        Private Function GetFeedNotifications(emplyomentUID As Guid) As IEnumerable(Of Notification)
            Dim feedIds = GetFeedReceiverFeedIds(emplyomentUID)
            Dim shownFeeds As IEnumerable(Of Guid) = GetEmploymentShownNotificationIds(HumanResourcesEnums.NotificationLinkTyp.Feed, emplyomentUID)
            Dim feedReminder As IEnumerable(Of Tuple(Of Guid, Guid)) = GetEmploymentReminderNotifications(HumanResourcesEnums.NotificationLinkTyp.Feed, emplyomentUID)

            ' A post counts as new when the employee's team or the employee is a receiver, no
            ' log row exists for it, and the employee did not write it. Each call
            ' gives these entries a fresh NotificationUID, so the IDs are not stable between
            ' calls.
            Dim result = _feedRepository.GetFeeds(emplyomentUID, Function(x) feedIds.Contains(x.FeedUID) AndAlso Not shownFeeds.Contains(x.FeedUID) AndAlso x.CreatorUID <> emplyomentUID).Select(Function(x) New Notification With {.NotificationUID = Guid.NewGuid, .EmploymentUID = emplyomentUID, .LinkedObject = x, .LinkTyp = HumanResourcesEnums.NotificationLinkTyp.Feed, .LinkUID = x.FeedUID}).ToList
            If feedReminder.Count > 0 Then
                For Each reminder In feedReminder
                    ' Due reminders reuse the stored EintragUID as NotificationUID, and the post
                    ' is loaded with one GetFeed call per reminder.
                    result.Add(New Notification With {.EmploymentUID = emplyomentUID, .LinkedObject = _feedRepository.GetFeed(emplyomentUID, reminder.Item2), .LinkTyp = HumanResourcesEnums.NotificationLinkTyp.Feed, .LinkUID = reminder.Item2, .NotificationUID = reminder.Item1})
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Gets Shown Notifications for an Employment between the time period given
        ''' </summary>
        ''' <param name="employmentUID">Id of employment</param>
        Public Function GetShownNotifications(employmentUID As Guid, startDate As Date, endDate As Date) As IEnumerable(Of Notification) Implements INotificationRepository.GetShownNotifications
            Dim Notifications As List(Of Notification) = New List(Of Notification)
            Notifications.AddRange(GetShownFeedNotifications(employmentUID, startDate, endDate))
            Return Notifications
        End Function

        ''' <summary>
        ''' Creates all Notifications that were shown between the time period for one Employment
        ''' </summary>
        ''' <param name="employmentUID">Id of employment</param>
        Private Function GetShownFeedNotifications(employmentUID As Guid, startDate As Date, endDate As Date) As IEnumerable(Of Notification)
            Dim feedIds = GetFeedReceiverFeedIds(employmentUID)
            Dim shownFeeds As IEnumerable(Of Tuple(Of Guid, Date?)) = GetEmploymentShownNotificationIds(HumanResourcesEnums.NotificationLinkTyp.Feed, employmentUID, startDate, endDate)
            Dim filteredFeeds = shownFeeds.Select(Function(s) s.Item1).ToList

            ' Every post here is in filteredFeeds, so FirstOrDefault always finds a tuple. If a
            ' post has several log rows in range, the first timestamp wins.
            Return _feedRepository.GetFeeds(employmentUID, Function(x) feedIds.Contains(x.FeedUID) AndAlso filteredFeeds.Contains(x.FeedUID) AndAlso x.CreatorUID <> employmentUID).Select(Function(x) New Notification With {.NotificationUID = Guid.NewGuid, .EmploymentUID = employmentUID, .LinkedObject = x, .LinkTyp = HumanResourcesEnums.NotificationLinkTyp.Feed, .LinkUID = x.FeedUID, .ShownAt = shownFeeds.FirstOrDefault(Function(s) s.Item1 = x.FeedUID).Item2}).ToList
        End Function

    End Class
End Namespace
