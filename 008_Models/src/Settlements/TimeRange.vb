' Value type for a start and end instant. It rolls an end that precedes the start into the next
' day, caches the length in hours rounded to two decimals, and subtracts another range, leaving
' zero, one or two pieces.
Imports System.Runtime.Serialization

Namespace Settlements
<DataContract()>
<Serializable()>
Public Structure TimeRange

#Region " Properties "

    <DataMember>
    Public Property Start As DateTime

    <DataMember>
    Public Property [End] As DateTime

    Public ReadOnly Property Day As Date
        Get
            Return Me.Start.Date
        End Get
    End Property

    Public ReadOnly Property StartTime As TimeSpan
        Get
            Return Me.Start.TimeOfDay
        End Get
    End Property

    Public ReadOnly Property EndTime As TimeSpan
        Get
            Return Me.End.TimeOfDay
        End Get
    End Property

    ''' <summary>
    ''' Set only by the constructors and not a data member, so it keeps its old value when Start or
    ''' End is reassigned.
    ''' </summary>
    Private _hours As Double
    Public ReadOnly Property Hours As Double
        Get
            Return _hours
        End Get
    End Property

    Private Shared ReadOnly EMPTY_RANGES() As TimeRange = New TimeRange() {}

#End Region

#Region " Constructor "

    Public Sub New(start As DateTime, [end] As DateTime)
        ' A start of Mon 22:00 and an end of Mon 06:00 become Mon 22:00 to Tue 06:00, which gives
        ' 8 hours.
        If start > [end] Then [end] = start.Date.AddDays(1).Add([end].TimeOfDay)

        Me.Start = start
        Me.End = [end]

        _hours = Math.Round(([end] - start).TotalHours, 2)
    End Sub

    Public Sub New(day As Date, startTime As TimeSpan, endTime As TimeSpan)
        Dim start = day.Date.Add(startTime)
        Dim [end] = day.Date.Add(endTime)

        If start > [end] Then [end] = day.Date.AddDays(1).Add(endTime)

        Me.Start = start
        Me.End = [end]

        _hours = Math.Round(([end] - start).TotalHours, 2)
    End Sub
#End Region

#Region " Public Interface "

    ''' <summary>
    ''' The bounds are inclusive, so ranges that merely touch count as overlapping, whereas
    ''' GetCuttedRanges returns such a range unchanged.
    ''' </summary>
    Public Function OverlapsWith(ByVal higher As TimeRange) As Boolean
        Return Me.Start <= higher.End AndAlso higher.Start <= Me.End
    End Function

    Public Function GetCuttedRanges(ByVal higher As TimeRange) As TimeRange()
        If Me.Start >= higher.End OrElse higher.Start >= Me.End Then
            Return {Me}
        ElseIf Me.Start >= higher.Start AndAlso Me.End <= higher.End Then
            ' Me lies wholly inside higher. This branch must precede the partial cases, whose
            ' looser tests would also match.
            Return EMPTY_RANGES
        ElseIf Me.Start >= higher.Start AndAlso Me.End >= higher.End Then
            ' E.g. 08:00-16:00 minus 06:00-12:00 leaves 12:00-16:00. The piece runs from
            ' higher.End to Me.End.
            Return {New TimeRange(higher.End, Me.End)}
        ElseIf Me.Start <= higher.Start AndAlso Me.End <= higher.End Then
            ' This keeps Me.Start up to higher.Start. For Me 22:00-06:00 minus 02:00-08:00, the
            ' constructor rolls the end to 02:00 the next day, which gives 4 hours.
            Return {New TimeRange(Me.Day, Me.StartTime, higher.StartTime)}
        Else
            ' higher lies strictly inside Me, so 08:00-16:00 minus 10:00-12:00 gives 08:00-10:00
            ' and 12:00-16:00.
            Return {
                New TimeRange(Me.Day, Me.StartTime, higher.StartTime),
                New TimeRange(higher.End, Me.End)
            }
        End If
    End Function

#End Region

End Structure
End Namespace
