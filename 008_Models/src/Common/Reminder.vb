Imports HumanResourcesEnums

Namespace Common
Public Class Reminder

    ''' <summary>
    ''' Guid der Erinnerung.
    ''' </summary>
    Property ReminderUID() As Guid

    ''' <summary>
    ''' Guid der zuständigen Person.
    ''' </summary>
    Property EmploymentUID() As Guid

    ''' <summary>
    ''' Zeitpunkt der letzten Erinnerung.
    ''' </summary>
    Property FirstRemindedAt() As Date

    ''' <summary>
    ''' LinkTyp des Objektes, für das die Erinnerung erstellt wurde.
    ''' </summary>
    Property LinkType() As ErinnerungenLinkTypen

    ''' <summary>
    ''' Guid des Objekts, für das die Erinnerung erstellt wurde.
    ''' </summary>
    Property LinkUID() As Guid

    Property NotifyLevel() As NotificationLevel

    ''' <summary>
    ''' Gibt den Zeitpunkt an, zu welchem eine Erinnerung gesetzt wurde.
    ''' </summary>
    Property RemindAt() As Date

    ''' <summary>
    ''' Equality rests only on ReminderUID. Two reminders with the same UID are equal even if their
    ''' times, level or link differ.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        ' The type check is exact, so an instance of a derived type never compares equal.
        If obj Is Nothing OrElse obj.GetType IsNot GetType(Reminder) Then
            Return False
        End If

        Return DirectCast(obj, Reminder).ReminderUID = Me.ReminderUID

    End Function

End Class
End Namespace
