' Holds one meeting as a flat row for lists, with the names, colors and sort ids of its factory,
' department, category, group and state already resolved, plus task and participant counts and an
' address. The copy constructor builds an independent row from another one, and Groupable_Date
' gives lists a date to group by. Meeting.CreateReferenceDataMeetingForChanging reads a few of
' these properties to build a partial Meeting for editing.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class ListMeeting

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Konstruktor erzeugt eine neue Instanz des Meetings.
    ''' </summary>
    ''' <param name="meeting">Eine vorhandene Meeting-Instanz als Vorlage.</param>
    Public Sub New(ByVal meeting As ListMeeting)
        ' With a Nothing template the new instance keeps every default, exactly like the
        ' parameterless constructor.
        If (meeting IsNot Nothing) Then
            Me.MeetingUID = meeting.MeetingUID
            Me.Title = meeting.Title
            Me.Day = meeting.Day
            Me.IsDayNotFix = meeting.IsDayNotFix
            Me.FactoryShortName = meeting.FactoryShortName
            Me.FactoryColor = meeting.FactoryColor
            Me.DepartmentShortName = meeting.DepartmentShortName
            Me.DepartmentColor = meeting.DepartmentColor
            Me.CategoryUID = meeting.CategoryUID
            Me.CategoryColor = meeting.CategoryColor
            Me.CategoryName = meeting.CategoryName
            Me.CategoryShortName = meeting.CategoryShortName
            Me.CategorySortId = meeting.CategorySortId
            Me.GroupUID = meeting.GroupUID
            Me.GroupColor = meeting.GroupColor
            Me.GroupShortName = meeting.GroupShortName
            Me.GroupName = meeting.GroupName
            Me.GroupSortId = meeting.GroupSortId
            Me.NumberOfParticipants = meeting.NumberOfParticipants
            Me.NumberOfTasks = meeting.NumberOfTasks
            Me.NumberOfTasksDone = meeting.NumberOfTasksDone
            Me.StateUID = meeting.StateUID
            Me.StateColor = meeting.StateColor
            Me.StateShortName = meeting.StateShortName
            ' The array reference is copied, not its bytes, so both instances share one icon
            ' buffer and editing its contents in one shows in the other.
            Me.StateIcon = meeting.StateIcon
            Me.StateInternal = meeting.StateInternal
            Me.StartTime = meeting.StartTime
            Me.EndTime = meeting.EndTime
            Me.PostCode = meeting.PostCode
            Me.Street = meeting.Street
            Me.City = meeting.City
        End If
    End Sub

    Public Property MeetingUID As Guid

    Public Property Title As String

    Public Property Day As Date

    ''' <summary>
    ''' Meeting.CreateReferenceDataMeetingForChanging maps this flag to Meeting.IsOpen.
    ''' </summary>
    Public Property IsDayNotFix As Boolean

    ''' <summary>
    ''' The date a meeting list is grouped and ordered by: the meeting's day.
    ''' </summary>
    Public ReadOnly Property Groupable_Date As Date
        Get
            ' Returns Day, not StartTime; the two are stored separately, so changing StartTime
            ' does not move the meeting to another group.
            Return Day
        End Get
    End Property

    Public Property FactoryShortName As String

    Public Property FactoryColor As Integer

    Public Property DepartmentShortName As String

    Public Property DepartmentColor As Integer

    ''' <summary>
    ''' Nothing means the row has no category; only this Guid, not the name or color, is passed on
    ''' to a Meeting.
    ''' </summary>
    Public Property CategoryUID As Guid?

    Public Property CategoryColor As Integer

    Public Property CategoryName As String

    Public Property CategoryShortName As String

    Public Property CategorySortId As Integer

    Public Property GroupUID As Guid?

    Public Property GroupColor As Integer

    Public Property GroupShortName As String

    Public Property GroupName As String

    Public Property GroupSortId As Integer

    Public Property NumberOfParticipants As Integer

    Public Property NumberOfTasks As Integer

    Public Property NumberOfTasksDone As Integer

    Public Property StateUID As Guid?

    Public Property StateColor As Integer

    Public Property StateShortName As String

    Public Property StateIcon As Byte()

    ''' <summary>
    ''' This value is not carried into Meeting by CreateReferenceDataMeetingForChanging, which
    ''' copies StateUID only.
    ''' </summary>
    Public Property StateInternal As TerminStatusInternals

    Public Property StartTime As Date

    Public Property EndTime As Date

    Public Property PostCode As String

    Public Property Street As String

    Public Property City As String

    Public Overrides Function ToString() As String
        ' Lists show the title; it is Nothing when Title was never set.
        Return Me.Title
    End Function

End Class
End Namespace
