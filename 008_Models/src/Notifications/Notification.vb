' A notification for one employment that points to an item through LinkUID and LinkTyp;
' LinkedObject is untyped and ShownAt is nullable.
Imports HumanResourcesEnums

Namespace Notifications
Public Class Notification
    Public Property NotificationUID As Guid
    Public Property EmploymentUID As Guid

    Public Property LinkUID As Guid
    Public Property LinkTyp As NotificationLinkTyp
    Public Property LinkedObject As Object
    Public Property ShownAt As Date?
End Class
End Namespace
