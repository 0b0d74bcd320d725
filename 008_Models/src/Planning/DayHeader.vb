' Pairs a calendar day with its position index; the parameterless constructor leaves both at their
' defaults.
Namespace Planning
    Public Class DayHeader
        Public Sub New()
        End Sub
        Public Sub New(index As Integer, day As Date)
            Me.Index = index
            Me.Day = day
        End Sub

        Public Property Index As Integer
        Public Property Day As Date
    End Class
End Namespace
