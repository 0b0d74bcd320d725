' Holds one numbered item belonging to an event through EventUID, with ParentUID, title, text,
' color and an optional From/Until range.
Namespace Infoboard
    Public Class EventTop
        Public Property TopUID As Guid
        Public Property ParentUID As Guid
        Public Property EventUID As Guid
        Public Property Color As Integer
        Public Property From As Date?
        Public Property Text As String
        Public Property Title As String
        Public Property TopNumber As Integer
        Public Property Until As Date?
    End Class
End Namespace
