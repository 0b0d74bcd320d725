' Describes one employee property with its display data and keeps both the identifier and the name
' of its category and of its group next to its own.
Namespace Employees
''' <summary>
''' Eigenschaft eines Mitarbeiters
''' </summary>
Public Class PersonProperty

    Public Property PropertyUID() As Guid
    Public Property Name() As String
    Public Property ShortName() As String
    Public Property SortId() As Integer
    Public Property Color() As Integer
    Public Property Icon() As Byte()

    Public Property CategoryUID() As Guid
    Public Property CategoryName() As String

    Public Property GroupUID() As Guid
    Public Property GroupName() As String

End Class
End Namespace
