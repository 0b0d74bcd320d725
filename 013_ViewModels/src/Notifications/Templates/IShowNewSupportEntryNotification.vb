' Declares showing a support-entry notification by Guid, with title, text, editor, customer,
' customer partner and status strings.
Namespace Notifications.Templates

Public Interface IShowNewSupportEntryNotification

    Sub ShowNotification(ByVal NotificationUID As Guid, ByVal Titel As String, ByVal Text As String, ByVal Editor As String, ByVal Customer As String, ByVal CustomerPartner As String, ByVal Status As String)

End Interface

End Namespace
