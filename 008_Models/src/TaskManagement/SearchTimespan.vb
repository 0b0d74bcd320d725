' Marks a search window as a start and end date-time pair.
Namespace TaskManagement
    Public Class SearchTimespan
        Public StartOfInterval As DateTime
        Public EndOfInterval As DateTime
    End Class
End Namespace
