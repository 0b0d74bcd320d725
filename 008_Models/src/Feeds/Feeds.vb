' Plain data classes for feed-related records: teams, customers, customer projects, employments,
' stickers placed on feeds, meetings and tasks. They hold only auto-implemented properties, each
' keyed by a Guid, with no behavior or shared state. Employment refers to teams only through a
' sequence of team Guids, not Team objects, so team names come from separate Team records.
Namespace Feeds

Public Class Team
    Public Property TeamUID As Guid
    Public Property Name As String
End Class

Public Class Customer
    Public Property CustomerUID As Guid
    Public Property Name As String
End Class

Public Class CustomerProject
    Public Property CustomerProjectUID As Guid
    Public Property Name As String
End Class

Public Class Employment

    Public Property EmploymentUID As Guid
    Public Property Color As Integer
    Public Property DefaultBusinessShortname As String
    Public Property DefaultDepartmentShortname As String

    Public Property Email As String
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Nickname As String
    Public Property Shortname As String
    Public Property Telefone As String
    Public Property UserIcon As Byte()

    Public Property VisibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel

    ''' <summary>
    ''' Nullable, unlike the other Guid ids here, so an employment can come without any presence;
    ''' PresenceIcon and PresenceName go with it.
    ''' </summary>
    Public Property PresenceUID As Guid?
    Public Property PresenceIcon As Byte()
    Public Property PresenceName As String

    Public Property Teams As IEnumerable(Of Guid)

End Class

Public Class FeedSticker

    ''' <summary>
    ''' Links an assignment, a feed, an employment and a sticker by Guid, with the employment
    ''' shortname and sticker icon carried alongside the ids.
    ''' </summary>
    Public Property AssignmentUID As Guid
    Public Property FeedUID As Guid
    Public Property EmploymentUID As Guid
    Public Property EmploymentShortname As String
    Public Property Note As String
    Public Property StickerUID As Guid
    Public Property StickerIcon As Byte()
End Class

Public Class Meeting

    Public Property MeetingUID As Guid
    Public Property Title As String

End Class

Public Class TaskData

    Public Property TaskUID As Guid
    Public Property Kind As HumanResourcesEnums.TaskArten
    Public Property Title As String
End Class

End Namespace
