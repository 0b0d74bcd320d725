' Reminders have no list lookup; each one is fetched by ErinnerungenLinkTypen, link id and
' employment id.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface IRemindersRepository
        Sub Add(reminder As Reminder)
        Sub Delete(reminder As Reminder)
        Sub MarkAsChanged(reminder As Reminder)
        Function GetReminder(linkType As ErinnerungenLinkTypen, linkUID As Guid, employmentUID As Guid) As Reminder
        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
