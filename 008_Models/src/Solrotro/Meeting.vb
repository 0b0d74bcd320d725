' Holds a meeting's title, address, times, category and state icon bytes, and derives its calendar
' day from the start time.
Namespace Solrotro
    Public Class Meeting
        Public Property MeetingUID As Guid
        Public Property City As String
        Public Property EndTime As DateTime
        Public Property PostCode As String
        Public Property StartTime As DateTime
        Public Property StateIcon As Byte()
        Public Property Street As String
        Public Property Title As String
        Public Property CategoryUID As Guid?
        Public Property CategoryName As String

        ''' <summary>
        ''' Day drops the time part of StartTime, so a meeting that runs past midnight still reports
        ''' the day it began.
        ''' </summary>
        Public ReadOnly Property Day As Date
            Get
                Return StartTime.Date
            End Get
        End Property
    End Class
End Namespace
