' Describes a time window relative to the current moment by direction, unit and count, and turns
' it into concrete start and end times. GetDates reads the clock at call time, so the same
' TimeRange gives different spans on different calls.
Imports System
Namespace TaskManagement
''' <summary>
''' Plain holder for the two endpoints that GetDates produces.
''' </summary>
Public Class TimeRangeSpan
    Public StartDate As DateTime
    Public EndDate As DateTime
End Class

Public Class TimeRange
    Private _Actuality As TimeRangeActualities
    Private _Interval As TimeRangeIntervals
    Private _Value As Int32

    Public Property Actuality() As TimeRangeActualities
        Get
            Return _Actuality
        End Get
        Set(ByVal value As TimeRangeActualities)
            _Actuality = value
        End Set
    End Property

    Public Property Interval() As TimeRangeIntervals
        Get
            Return _Interval
        End Get
        Set(ByVal value As TimeRangeIntervals)
            _Interval = value
        End Set
    End Property

    Public Property Value() As Int32
        Get
            Return _Value
        End Get
        Set(ByVal value As Int32)
            _Value = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves Actuality and Interval at their zero enum values and Value at 0.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal actuality As TimeRangeActualities, ByVal interval As TimeRangeIntervals, ByVal value As Int32)
        Me.Actuality = actuality
        Me.Interval = interval
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Past ranges start at midnight Value units back and end at the current moment; coming ranges
    ''' start now and end at midnight Value units ahead. Example: Weeks, Past, Value 2 at 15:30
    ''' gives midnight 14 days ago to 15:30 today. Returns Nothing when Interval or Actuality
    ''' matches none of the listed cases.
    ''' </summary>
    Public Function GetDates() As TimeRangeSpan
        Dim result As TimeRangeSpan = Nothing

        Select Case Interval
            Case TimeRangeIntervals.Days
                Select Case Actuality
                    Case TimeRangeActualities.Past
                        result = New TimeRangeSpan() With {.StartDate = Date.Now.Date.AddDays(-Value), .EndDate = Date.Now}
                    Case TimeRangeActualities.Coming
                        ' Date.Now.Date truncates to midnight, so Days, Coming, Value 1 ends at
                        ' the start of tomorrow, not 24 hours from now.
                        result = New TimeRangeSpan() With {.StartDate = Date.Now, .EndDate = Date.Now.Date.AddDays(Value)}
                End Select

            Case TimeRangeIntervals.Months
                Select Case Actuality
                    Case TimeRangeActualities.Past
                        ' AddMonths clamps to the target month's last day, so going one month back
                        ' from the 31st into a 30-day month lands on the 30th.
                        result = New TimeRangeSpan() With {.StartDate = Date.Now.Date.AddMonths(-Value), .EndDate = Date.Now}
                    Case TimeRangeActualities.Coming
                        result = New TimeRangeSpan() With {.StartDate = Date.Now, .EndDate = Date.Now.Date.AddMonths(Value)}
                End Select

            Case TimeRangeIntervals.Weeks
                Select Case Actuality
                    Case TimeRangeActualities.Past
                        result = New TimeRangeSpan() With {.StartDate = Date.Now.Date.AddDays(-(Value * 7)), .EndDate = Date.Now}
                    Case TimeRangeActualities.Coming
                        result = New TimeRangeSpan() With {.StartDate = Date.Now, .EndDate = Date.Now.Date.AddDays(Value * 7)}
                End Select

            Case TimeRangeIntervals.Years
                Select Case Actuality
                    Case TimeRangeActualities.Past
                        result = New TimeRangeSpan() With {.StartDate = Date.Now.Date.AddYears(-Value), .EndDate = Date.Now}
                    Case TimeRangeActualities.Coming
                        result = New TimeRangeSpan() With {.StartDate = Date.Now, .EndDate = Date.Now.Date.AddYears(Value)}
                End Select
        End Select

        Return result
    End Function

End Class
End Namespace
