' Raises MailChanged with a NotifyMailChangedEventArgs for anyone listening.
Namespace Mails
    Public Interface INotifyMailChanged
        Event MailChanged(sender As Object, e As NotifyMailChangedEventArgs)
    End Interface
End Namespace
