' Data classes for availability wishes. Availability flattens one entry together with its
' employee, absence and wish-type details, and WishType describes a selectable wish type.
' Availability has two helpers: Copy gives a separate instance that can be edited, and UpdateFrom
' writes another instance's values onto an existing one.
Namespace Wishes
Public Class Availability
    Public Property Id As Guid
    Public Property EventId As Guid?
    Public Property [Day] As Date
    Public Property From As TimeSpan?
    Public Property Until As TimeSpan?
    Public Property Note As String
    Public Property CreatedAt As DateTime
    Public Property CreatedBy As Guid
    Public Property CreatedWith As HumanResourcesEnums.ProgrammIds
    Public Property SubmittedAt As DateTime

    Public Property EmploymentId As Guid
    Public Property EmployeeColor As Integer
    Public Property EmployeeNickname As String
    Public Property EmployeeShortname As String
    Public Property EmploymentMonthHoursContract As Double
    Public Property EmploymentMonthHoursMax As Double

    Public Property AbsenceId As Guid?
    Public Property AbsenceReasonColor As Integer
    Public Property AbsenceReasonShortname As String

    Public Property WishtypeId As Guid
    Public Property WishtypeColor As Integer
    Public Property WishtypeInternal As HumanResourcesEnums.WunschartEnum
    Public Property WishtypeShortname As String
    Public Property WishtypeSort As Integer

    ''' <summary>
    ''' Copies every property except Id, Day and the employee fields (EmploymentId, color, nickname,
    ''' shortname, contract and max month hours). The target therefore keeps its identity, date and
    ''' employee, while it takes over the time range, note, audit data, absence and wish type.
    ''' </summary>
    Public Sub UpdateFrom(ByVal other As Availability)
        AbsenceId = other.AbsenceId
        AbsenceReasonColor = other.AbsenceReasonColor
        AbsenceReasonShortname = other.AbsenceReasonShortname
        CreatedAt = other.CreatedAt
        CreatedBy = other.CreatedBy
        CreatedWith = other.CreatedWith

        EventId = other.EventId
        From = other.From
        Note = other.Note

        SubmittedAt = other.SubmittedAt
        Until = other.Until
        WishtypeId = other.WishtypeId
        WishtypeColor = other.WishtypeColor
        WishtypeInternal = other.WishtypeInternal
        WishtypeShortname = other.WishtypeShortname
        WishtypeSort = other.WishtypeSort
    End Sub

    Public Function Copy() As Availability
        ' MemberwiseClone copies fields shallowly. Every property here is a value type or an
        ' immutable string, so changing a property on the copy leaves the original unchanged.
        Return DirectCast(Me.MemberwiseClone(), Availability)
    End Function
End Class

Public Class WishType
    Public Property TypeUID As Guid
    Public Property Businesses As IEnumerable(Of Guid)
    Public Property Color As Integer
    Public Property IsDeleted As Boolean
    Public Property Name As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property Type As HumanResourcesEnums.WunschartEnum

End Class


End Namespace
