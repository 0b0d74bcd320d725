' Six independent Boolean flags, all False on a new instance. TeamdeskRights holds one as its
' Projects part.
Namespace EmploymentRights
    Public Class TeamdeskProjectsRights
        Public Property AllowTasks As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowDocuments As Boolean
        Public Property AllowMeetings As Boolean
        Public Property AllowLists As Boolean
        Public Property AllowMails As Boolean
    End Class

End Namespace
