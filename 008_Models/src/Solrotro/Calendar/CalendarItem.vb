' Plain data holder for one calendar entry with its id, type, name, day, color and priority.
Namespace Solrotro.Calendar
    Public Class CalendarItem

        Public Property Id As Guid
        Public Property Typ As CalendarItemTyp
        Public Property Name As String
        Public Property Day As Date
        Public Property Color As Integer
        Public Property Priority As Integer


    End Class

End Namespace
