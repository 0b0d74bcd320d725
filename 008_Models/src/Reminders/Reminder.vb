' Holds one reminder as plain data: the item and its type, when to remind, an optional deadline, a
' notification level, state display data and creator details.
Namespace Reminders
    Public Class Reminder
        Public Property ReminderUID As Guid
        Public Property ItemUID As Guid
        Public Property Type As ReminderTypes
        Public Property TypeName As String
        Public Property Name As String
        Public Property RemindAt As DateTime
        Public Property DeadlineAt As DateTime?
        Public Property NotificationLevel As HumanResourcesEnums.NotificationLevel
        Public Property StateShortName As String
        Public Property StateIcon As Byte()
        ''' <summary>
        ''' Nullable, so a reminder can have no creator.
        ''' </summary>
        Public Property CreatorUID As Guid?
        Public Property CreatorName As String
        Public Property CreatorShortName As String
        Public Property CreatorFoto As Byte()
    End Class
End Namespace
