' Five independent Boolean flags, all False on a new instance. TeamdeskRights holds one as its
' Sprints part.
Namespace EmploymentRights
    Public Class TeamdeskSprintsRights
        Public Property AllowTasks As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowDocuments As Boolean
        Public Property AllowMeetings As Boolean
        Public Property AllowLists As Boolean
    End Class

End Namespace
