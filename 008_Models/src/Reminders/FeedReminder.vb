' Carries one feed entry's identifier, title, text and sender as data.
Namespace Reminders
    Public Class FeedReminder
        Public Property FeedUID As Guid
        Public Property Titel As String
        Public Property Text As String
        Public Property Sender As String
    End Class
End Namespace
