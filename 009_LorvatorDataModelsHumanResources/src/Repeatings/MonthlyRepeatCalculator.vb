Namespace Repeatings
Public Class MonthlyRepeatCalculator : Implements IRepeatDateCalculator

    ''' <summary>
    ''' Gibt an, ob es in diesem Wiederholungsmuster zu Wiederholungen kommt.
    ''' </summary>
    Private _canCalculate As Boolean

    ''' <summary>
    ''' Speichert, an welchen Wochentagen das Ereignis wiederholt werden soll.
    ''' </summary>
    Private _weekdays As Boolean() = New Boolean(6) {}

    ''' <summary>
    ''' Speichert das Interval.
    ''' </summary>
    Private _interval As Integer

    ''' <summary>
    ''' Speichert die Information, an welchem Tag im Monat das Ereignis wiederholt werden soll.
    ''' </summary>
    Private _dayOfMonth As Integer

    Public Sub New(repeat As Repeats)
        If repeat Is Nothing Then Throw New ArgumentNullException("Die übergebenen Wiederholungsoptionen dürfen nicht Null sein.")

        ' GetDates needs this to be true: with an interval of 0 the month jump lands on the same
        ' month again and the loop never ends.
        _canCalculate = (repeat.Intervall > 0 AndAlso repeat.xterTagDesMonats > 0 AndAlso (repeat.Mo OrElse repeat.Di OrElse repeat.Mi OrElse repeat.Do OrElse repeat.Fr OrElse repeat.Sa OrElse repeat.So))

        _weekdays = New Boolean() {repeat.So, repeat.Mo, repeat.Di, repeat.Mi, repeat.Do, repeat.Fr, repeat.Sa}

        _interval = repeat.Intervall
        _dayOfMonth = repeat.xterTagDesMonats
    End Sub

    Public Function CanCalculate() As Boolean Implements IRepeatDateCalculator.CanCalculate
        Return _canCalculate
    End Function

    Public Function GetDates(startDate As Date, endDate As Date) As List(Of Date) Implements IRepeatDateCalculator.GetDates
        Dim dates As New List(Of Date)
        ' Starts on day 1 so week blocks count from the month's start; dates before startDate are
        ' skipped below.
        Dim monthDate As New Date(startDate.Year, startDate.Month, 1)
        Dim date_ As Date = monthDate

        While date_ <= endDate
            ' Days 1 to 7 are block 0, 8 to 14 block 1, 29 to 31 block 4; so 2 with Monday picks
            ' the second Monday.
            If date_ >= startDate AndAlso _weekdays(CInt(date_.DayOfWeek)) AndAlso Math.Floor((date_.Day - 1) / 7) = _dayOfMonth - 1 Then
                dates.Add(date_)
            End If

            date_ = date_.AddDays(1)

            ' At each new month, jump from the current month's first by the interval: 2 from
            ' January 1 gives March 1.
            If date_.Day = 1 Then
                monthDate = monthDate.AddMonths(_interval)
                date_ = monthDate
            End If
        End While

        Return dates
    End Function
End Class
End Namespace
