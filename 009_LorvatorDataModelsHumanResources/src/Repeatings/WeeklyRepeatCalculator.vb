Namespace Repeatings
Public Class WeeklyRepeatCalculator : Implements IRepeatDateCalculator

    ''' <summary>
    ''' Gibt an, ob es in diesem Wiederholungsmuster zu Wiederholungen kommt.
    ''' </summary>
    Private _canCalculate As Boolean

    ''' <summary>
    ''' Speichert, an welchen Wochentagen das Ereignis wiederholt werden soll.
    ''' </summary>
    Private _weekdays As Boolean() = New Boolean(6) {}

    ''' <summary>
    ''' Speichert die Information, in welchen Abständen das Ereignis stattfinden soll.
    ''' </summary>
    Private _interval As Integer

    Public Sub New(repeat As Repeats)
        If repeat Is Nothing Then Throw New ArgumentNullException("Die übergebenen Wiederholungsoptionen dürfen nicht Null sein.")

        ' GetDates needs this to be true: with an interval of 0 it keeps jumping back to the same
        ' Monday and the loop never ends.
        _canCalculate = (repeat.Intervall > 0 AndAlso (repeat.Mo OrElse repeat.Di OrElse repeat.Mi OrElse repeat.Do OrElse repeat.Fr OrElse repeat.Sa OrElse repeat.So))

        _weekdays = New Boolean() {repeat.So, repeat.Mo, repeat.Di, repeat.Mi, repeat.Do, repeat.Fr, repeat.Sa}

        _interval = repeat.Intervall
    End Sub

    Public Function CanCalculate() As Boolean Implements IRepeatDateCalculator.CanCalculate
        Return _canCalculate
    End Function

    Public Function GetDates(startDate As Date, endDate As Date) As List(Of Date) Implements IRepeatDateCalculator.GetDates
        Dim dates As New List(Of Date)
        Dim x As Date = startDate
        ' (DayOfWeek + 6) Mod 7 counts days since Monday: Wednesday 3 gives 2, Sunday 0 gives 6,
        ' so weekDate is that week's Monday.
        Dim weekDate As Date = startDate.AddDays(-((CInt(startDate.DayOfWeek) + 6) Mod 7))

        While x <= endDate
            If _weekdays(CInt(x.DayOfWeek)) Then dates.Add(x)

            x = x.AddDays(1)

            ' At each Monday, jump from the week's Monday by interval weeks; 2 skips every other
            ' week. The first week starts at startDate, not at its Monday.
            If x.DayOfWeek = DayOfWeek.Monday Then
                weekDate = weekDate.AddDays(_interval * 7)
                x = weekDate
            End If
        End While

        Return dates
    End Function
End Class
End Namespace
