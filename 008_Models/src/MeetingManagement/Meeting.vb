' Holds the full record of a meeting: owner and creator ids, timing, place, reminder, visibility
' and type. It also holds, in a separate region, optional links to category, group, customer, task
' defaults and sprint, each id paired with a display name. Clone gives a shallow copy.
' CreateReferenceDataMeetingForChanging turns a ListMeeting row into a sparse Meeting that holds
' only the fields the row has.
Namespace MeetingManagement
Public Class Meeting

    Public Sub New()

    End Sub

    Public Property MeetingUID As Guid

    Public Property BusinessUID As Guid

    Public Property CompanyUID As Guid

    Public Property CreatorUID As Guid

    Public Property DepartmentUID As Guid

    Public Property StateUID As Guid?

    Public Property Begin As Date

    Public Property City As String

    Public Property CreatedAt As Date

    Public Property DocumentsFolder As String

    ''' <summary>
    ''' The brackets are needed because End is a Visual Basic keyword; callers still write .End.
    ''' </summary>
    Public Property [End] As Date

    Public Property FilesPrefix As String

    Public Property FilesSuffix As String

    Public Property IsDeleted As Boolean

    Public Property IsOpen As Boolean

    Public Property IsWholeDay As Boolean

    Public Property Location As HumanResourcesEnums.TerminLocations

    Public Property PostCode As String

    ''' <summary>
    ''' The brackets are needed because Private is a keyword.
    ''' </summary>
    Public Property [Private] As HumanResourcesEnums.TerminPrivatStati

    Public Property ReminderAt As Date?

    Public Property ReminderLevel As HumanResourcesEnums.NotificationLevel

    Public Property Room As String

    Public Property Street As String

    Public Property Text As String

    Public Property Title As String

    Public Property Color As Integer

    Public Property Type As HumanResourcesEnums.TerminArten

    Public Property VisibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel

#Region "Constructed data"

    Public Property IsTemplate As HumanResourcesEnums.TerminIstVorlage

    ''' <summary>
    ''' CreateReferenceDataMeetingForChanging fills CategoryUID and GroupUID but leaves the names
    ''' and colors in this region at Nothing and zero.
    ''' </summary>
    Public Property CategoryUID As Guid?

    Public Property CategoryName As String

    Public Property CategoryColor As Integer

    Public Property GroupUID As Guid?

    Public Property GroupName As String

    Public Property GroupColor As Integer

    Public Property CustomerUID As Guid?

    Public Property CustomerName As String

    Public Property CustomerAddressUID As Guid?

    Public Property CustomerAddressName As String

    Public Property CustomerProjectUID As Guid?

    Public Property CustomerProjectName As String

    Public Property DefaultTaskContextUID As Guid?

    Public Property DefaultTaskContextName As String

    Public Property DefaultTaskProjectUID As Guid?

    Public Property DefaultTaskProjectName As String

    Public Property DefaultParentTaskUID As Guid?

    Public Property DefaultParentTaskName As String

    Public Property SprintUID As Guid?

    Public Property SprintName As String

#End Region

    Public Function Clone() As Meeting
        ' Every property is a value type, a nullable, an enum or an immutable string, so the
        ' shallow copy shares no object that can be changed.
        Return DirectCast(MemberwiseClone(), Meeting)
    End Function

    Public Shared Function CreateReferenceDataMeetingForChanging(ByVal listMeeting As ListMeeting) As Meeting
        With listMeeting
            ' Eleven fields are mapped: StartTime becomes Begin, EndTime becomes End and
            ' IsDayNotFix becomes IsOpen. Everything else keeps its default, so BusinessUID,
            ' CompanyUID and DepartmentUID are Guid.Empty, CreatedAt is Date.MinValue and Text is
            ' Nothing. A Nothing listMeeting raises NullReferenceException when its first property
            ' is read.
            Return New Meeting With {
                .MeetingUID = listMeeting.MeetingUID,
                .Title = listMeeting.Title,
                .Begin = listMeeting.StartTime,
                .End = listMeeting.EndTime,
                .IsOpen = listMeeting.IsDayNotFix,
                .CategoryUID = listMeeting.CategoryUID,
                .GroupUID = listMeeting.GroupUID,
                .StateUID = listMeeting.StateUID,
                .PostCode = listMeeting.PostCode,
                .Street = listMeeting.Street,
                .City = listMeeting.City
            }
        End With
    End Function
End Class
End Namespace
