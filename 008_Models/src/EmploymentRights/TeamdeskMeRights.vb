' Seven independent Boolean flags. All are False on a new instance, so nothing is granted until
' each one is set; TeamdeskRights holds one as its Me part.
Namespace EmploymentRights
    Public Class TeamdeskMeRights
        Public Property AllowMyData As Boolean
        Public Property AllowTimes As Boolean
        Public Property AllowLists As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowTasks As Boolean
        Public Property AllowVacations As Boolean
        Public Property AllowMails As Boolean
    End Class

End Namespace
