' Describes an event for one business and derives full start and end timestamps by combining each
' day with its optional time of day.
Namespace Infoboard
    Public Class [Event]
        Public Property EventUID As Guid
        Public Property Color As Integer
        Public Property EndDay As DateTime
        Public Property EndTime As TimeSpan?
        Public Property Name As String
        Public Property StartDay As DateTime
        Public Property StartTime As TimeSpan?
        Public Property BusinessUID As Guid
        Public Property BusinessName As String
        ''' <summary>
        ''' A missing StartTime leaves StartDay unchanged, so the start is whatever time StartDay
        ''' already holds.
        ''' </summary>
        Public ReadOnly Property EventStart As DateTime
            Get
                If (StartTime.HasValue) Then
                    Return StartDay.Add(StartTime.Value)
                Else
                    Return StartDay
                End If
            End Get
        End Property
        Public ReadOnly Property EventEnd As DateTime
            Get
                ' A missing EndTime falls back to 23:59:59, so an EndDay at midnight yields
                ' 23:59:59 of that same day.
                Return EndDay.Add(If(EndTime, New TimeSpan(23, 59, 59)))
            End Get
        End Property
    End Class
End Namespace
