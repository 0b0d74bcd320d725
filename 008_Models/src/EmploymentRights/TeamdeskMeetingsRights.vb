' Six independent Boolean flags, all False on a new instance. TeamdeskRights holds one as its
' Meetings part.
Namespace EmploymentRights
    Public Class TeamdeskMeetingsRights
        Public Property AllowAgenda As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowDocuments As Boolean
        Public Property AllowServiceTrips As Boolean
        Public Property AllowLists As Boolean
        Public Property AllowMails As Boolean
    End Class

End Namespace
