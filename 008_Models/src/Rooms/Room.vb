' Holds one room as a flat record of its identity, display fields, sort position and optional
' validity dates, next to the ids and display fields of the business, category and group it
' belongs to.
Imports HumanResourcesEnums.Rooms

Namespace Rooms
Public Class Room
    Public Property Id As Guid
    Public Property TypeId As Guid?
    Public Property Color As Integer
    Public Property Name As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property ValidFrom As Date?
    Public Property ValidUntil As Date?

    Public Property BusinessId As Guid
    Public Property BusinessName As String

    ''' <summary>
    ''' CategoryId and GroupId may be Nothing while BusinessId may not; the Integer colour fields
    ''' have no null state and stay zero unless set.
    ''' </summary>
    Public Property CategoryId As Guid?
    Public Property CategoryColor As Integer
    Public Property CategoryName As String
    Public Property CategoryShortname As String

    Public Property GroupId As Guid?
    Public Property GroupColor As Integer
    Public Property GroupName As String
    Public Property GroupShortname As String

End Class

End Namespace
