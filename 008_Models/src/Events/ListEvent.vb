' Holds one event's summary for list display: its dates and times, an optional preparation window,
' an Id shown with a prefix and suffix, and category, group and state display data. The read-only
' properties build full start and end moments from the separate date and time parts. GetEventBegin
' and GetEventEnd widen these to cover the preparation window. CopyFrom transfers field values
' from another instance.
Namespace Events
Public Class ListEvent

    Public Property EventUID As Guid

    Public Property Color As Integer

    ''' <summary>
    ''' Each date and its time of day are stored separately; StartTime and EndTime add the TimeSpan
    ''' to the Date to get one moment.
    ''' </summary>
    Public Property EventEnd As Date
    Public Property EventEndTime As TimeSpan
    Public Property EventStart As Date
    Public Property EventStartTime As TimeSpan

    ''' <summary>
    ''' Both are optional. When set, they can move the overall span outward but never inward.
    ''' </summary>
    Public Property PreparationStart As Date?
    Public Property PreparationEnd As Date?

    Public Property Id As Integer
    Public Property IdPrefix As String
    Public Property IdSuffix As String

    Public ReadOnly Property IdText As String
        Get
            ' For example, prefix "EV", Id 42 and suffix "X" give "EV-42-X".
            Return $"{IdPrefix}-{Id}-{IdSuffix}"
        End Get
    End Property

    Public Property IsTemplate As Boolean

    Public Property Name As String

    Public Property CategoryUID As Guid?
    Public Property CategoryName As String
    Public Property CategorySortId As Integer
    Public Property CategoryColor As Integer

    Public Property GroupUID As Guid?
    Public Property GroupName As String
    Public Property GroupSortId As Integer

    Public Property StateUID As Guid?
    Public Property StateIcon As Byte()
    Public Property StateName As String
    Public Property StateSortId As Integer

    Public ReadOnly Property EndTime As DateTime
        Get
            Return EventEnd.Add(EventEndTime)
        End Get
    End Property

    Public ReadOnly Property HasMultipleDays As Boolean
        Get
            ' Compares the Date fields, not the combined moments, so the times of day do not
            ' affect the result.
            Return EventEnd <> EventStart
        End Get
    End Property

    Public ReadOnly Property StartTime As DateTime
        Get
            Return EventStart.Add(EventStartTime)
        End Get
    End Property

    Public Function GetEventBegin() As DateTime
        ' Takes the earlier of the two. If the event starts at 10:00 and preparation at 08:00, the
        ' result is 08:00; if preparation starts at 11:00, the result is 10:00.
        Return If(PreparationStart Is Nothing, StartTime, If(PreparationStart < StartTime, PreparationStart.Value, StartTime))
    End Function

    Public Function GetEventEnd() As DateTime
        ' Takes the later of the two, so preparation that runs past the event end extends the
        ' span.
        Return If(PreparationEnd Is Nothing, EndTime, If(PreparationEnd > EndTime, PreparationEnd.Value, EndTime))
    End Function

    ''' <summary>
    ''' A Nothing argument is ignored. EventUID, IsTemplate and CategoryColor are not copied, and
    ''' StateIcon shares the same array reference.
    ''' </summary>
    Public Sub CopyFrom(ev As ListEvent)
        If ev Is Nothing Then
            Return
        End If

        CategoryName = ev.CategoryName
        CategorySortId = ev.CategorySortId
        CategoryUID = ev.CategoryUID
        Color = ev.Color
        EventEnd = ev.EventEnd
        EventEndTime = ev.EventEndTime
        EventStart = ev.EventStart
        EventStartTime = ev.EventStartTime
        GroupName = ev.GroupName
        GroupUID = ev.GroupUID
        GroupSortId = ev.GroupSortId
        Id = ev.Id
        IdPrefix = ev.IdPrefix
        IdSuffix = ev.IdSuffix
        Name = ev.Name
        StateIcon = ev.StateIcon
        StateName = ev.StateName
        StateSortId = ev.StateSortId
        StateUID = ev.StateUID
        PreparationEnd = ev.PreparationEnd
        PreparationStart = ev.PreparationStart
    End Sub
End Class
End Namespace
