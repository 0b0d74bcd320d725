' Describes a named, colored event of one business with start and end.
Namespace Worktimes
''' <summary>
''' Brackets are needed because Event is a Visual Basic keyword.
''' </summary>
Public Class [Event]
    Public Property EventUID As Guid
    Public Property BusinessUID As Guid
    Public Property Color As Integer
    Public Property EventEnd As Date
    Public Property EventStart As Date
    Public Property Name As String
    Public Property SortId As Integer
End Class
End Namespace
