' Has no member for 0, the default value of an unset ReminderTypes.
Namespace Reminders
    Public Enum ReminderTypes
        Meeting = 1
        Task = 5
        TaskAction = 6
        Employee = 10
        Document = 15
        Incident = 20
    End Enum
End Namespace
