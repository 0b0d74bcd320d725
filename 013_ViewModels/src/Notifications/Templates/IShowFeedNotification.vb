' Declares showing a feed notification with title, text and sender, plus three string arguments
' for the activation, remove-click and answer actions.
Namespace Notifications.Templates

Public Interface IShowFeedNotification

    Sub ShowNotification(ByVal NotificationUID As Guid, ByVal Titel As String, ByVal Text As String, ByVal Sender As String, ByVal ActivationButtonArgument As String, ByVal RemoveClickToastArgument As String, ByVal AnswerButtonArgument As String)

End Interface

End Namespace
