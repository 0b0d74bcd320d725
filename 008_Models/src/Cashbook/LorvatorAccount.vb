' Carries one account as a flat record: its own display fields together with copies of its
' category's and group's identifiers, colors, names and sort positions.
Namespace Cashbook
Public Class LorvatorAccount

    Public Property AccountUID As Guid
    Public Property Color As Integer
    Public Property Comment As String
    Public Property DashboardLine As Integer
    Public Property DashboardText As String
    Public Property Icon() As Byte()
    Public Property Name As String
    Public Property Note As String
    Public Property Shortname As String
    Public Property SortId As Integer

    ''' <summary>
    ''' Only the nullable UIDs can mark an absent category, group or symbol; the color and sort
    ''' fields beside them default to 0.
    ''' </summary>
    Public Property CategoryUID As Guid?
    Public Property CategoryColor As Integer
    Public Property CategoryName As String
    Public Property CategoryShortname As String
    Public Property CategorySortId As Integer

    Public Property GroupUID As Guid?
    Public Property GroupColor As Integer
    Public Property GroupName As String
    Public Property GroupShortname As String
    Public Property GroupSortId As Integer

    Public Property SymbolUID As Guid?

End Class
End Namespace
