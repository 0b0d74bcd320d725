Namespace Repeatings
Public Class DaylyRepeatCalculator : Implements IRepeatDateCalculator

    ''' <summary>
    ''' Gibt an, ob es in diesem Wiederholungsmuster zu Wiederholungen kommt.
    ''' </summary>
    Private _canRepeat As Boolean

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

        ' Repeats only with a positive interval and at least one chosen weekday; GetDates does not
        ' check this itself.
        _canRepeat = (repeat.Intervall > 0 AndAlso (repeat.Mo OrElse repeat.Di OrElse repeat.Mi OrElse repeat.Do OrElse repeat.Fr OrElse repeat.Sa OrElse repeat.So))

        ' Order Sunday to Saturday matches DayOfWeek values 0 to 6, so the array is indexed
        ' directly by DayOfWeek.
        _weekdays = New Boolean() {repeat.So, repeat.Mo, repeat.Di, repeat.Mi, repeat.Do, repeat.Fr, repeat.Sa}

        _interval = repeat.Intervall
    End Sub

    Public Function CanCalculate() As Boolean Implements IRepeatDateCalculator.CanCalculate
        Return _canRepeat
    End Function

    Public Function GetDates(startDate As Date, endDate As Date) As List(Of Date) Implements IRepeatDateCalculator.GetDates
        Dim dates As New List(Of Date)
        Dim date_ As Date = startDate

        ' Both bounds are inclusive; an endDate before startDate gives an empty list.
        While date_ <= endDate
            If _weekdays(CInt(date_.DayOfWeek)) Then dates.Add(date_)
            date_ = date_.AddDays(If(_interval > 1, _interval, 1))
        End While

        Return dates
    End Function
End Class
End Namespace
