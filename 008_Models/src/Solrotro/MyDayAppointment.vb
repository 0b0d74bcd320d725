' Holds one entry of a day view, either a task or a meeting, as plain auto-properties with no
' logic of their own; callers fill and read it directly.
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Solrotro

    ''' <summary>
    ''' Ein Microsoft ToDo oder Outlook Termin
    ''' </summary>
    Public Class MyDayAppointment

        Public Property MyDayAppointmentUID() As System.Guid
        Public Property AppointmentTyp() As MyDayAppointmentTyp
        Public Property StartDate() As Date
        Public Property EndDate() As Date
        Public Property StateUID() As System.Nullable(Of System.Guid)
        Public Property Priority() As TaskPrioritäten
        Public Property ContextUID() As Nullable(Of System.Guid) ' ID des Tasks oder der Aufgabe
        Public Property Titel() As String
        Public Property Info() As String


        ''' <summary>
        ''' The explicit values fix Task at 0 and Meeting at 1, so an AppointmentTyp left at its
        ''' default reads as Task.
        ''' </summary>
        Public Enum MyDayAppointmentTyp
            Task = 0
            Meeting = 1
        End Enum

    End Class

End Namespace
