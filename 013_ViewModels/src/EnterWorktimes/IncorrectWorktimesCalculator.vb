' Finds worktimes whose spans overlap a neighbour or run backwards, and returns their TimeUIDs.
' Breaks are skipped, and the remaining worktimes become DateSpan objects sorted by start. Each
' span is compared only with the span just before it and the span just after it. A DateSpan also
' flags itself, through its property setters, when its start is later than its end.
Imports Models.Employees

Namespace EnterWorktimes
Public Class IncorrectWorktimesCalculator


    ''' <summary>
    ''' Boundaries are strict. 8:00–12:00 followed by 12:00–13:00 is not flagged. With 8:00–12:00
    ''' and 11:00–13:00 both are flagged: the first because 11:00 lies inside it, the second because
    ''' 12:00 does.
    ''' </summary>
    Public Function CheckWorktimeErrors(worktimes As IEnumerable(Of Worktime)) As IEnumerable(Of Guid)
        Dim relevantWorktimes = (From x In worktimes Where Not x.IsBreak Select s = New DateSpan(x.WorkStart, x.WorkEnd, x.TimeUID) Order By s.StartDate).ToList

        For i = 0 To relevantWorktimes.Count - 1
            Dim previous = If(i > 0, relevantWorktimes(i - 1), Nothing)
            Dim current = relevantWorktimes(i)
            Dim nextOne = If(i < relevantWorktimes.Count - 1, relevantWorktimes(i + 1), Nothing)
            ' A previous span with no end gives nothing to test, so it never flags the current
            ' span from this side.
            current.HasErrors = current.HasErrors OrElse (previous IsNot Nothing AndAlso previous.EndDate IsNot Nothing AndAlso current.ContainsDate(previous.EndDate.Value))
            current.HasErrors = current.HasErrors OrElse (nextOne IsNot Nothing AndAlso current.ContainsDate(nextOne.StartDate))
        Next
        Return (From x In relevantWorktimes Where x.HasErrors Select x.TimeUID).ToList
    End Function
    Private Class DateSpan
        Public Sub New(Start As DateTime, [End] As DateTime?, timeuid As Guid)
            Me.StartDate = Start
            Me.EndDate = [End]
            Me.TimeUID = timeuid
        End Sub

        Private _startDate As DateTime
        Private _endDate As DateTime?
        Public Property StartDate As DateTime
            Get
                Return _startDate
            End Get
            Set(value As DateTime)
                If Not Object.Equals(_startDate, value) Then
                    _startDate = value
                    CheckDates()
                End If
            End Set
        End Property
        Public Property EndDate As DateTime?
            Get
                Return _endDate
            End Get
            Set(value As DateTime?)
                If Not Object.Equals(_endDate, value) Then
                    _endDate = value
                    CheckDates()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Runs only while an end date exists, and once HasErrors is set it stays set.
        ''' </summary>
        Private Sub CheckDates()
            If Not Me.HasErrors AndAlso _endDate IsNot Nothing Then
                Me.HasErrors = _startDate > _endDate.Value
            End If

        End Sub
        ''' <summary>
        ''' A span with no end contains every later date, so it is flagged whenever another span
        ''' starts after it.
        ''' </summary>
        Public Function ContainsDate(checkedDate As DateTime) As Boolean
            If Me.EndDate IsNot Nothing Then
                Return Me.StartDate < checkedDate AndAlso Me.EndDate.Value > checkedDate
            Else
                Return Me.StartDate < checkedDate
            End If

        End Function
        Public Property HasErrors As Boolean
        Public Property TimeUID As Guid
    End Class


End Class

End Namespace
