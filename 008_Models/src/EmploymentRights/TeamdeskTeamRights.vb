' Five independent Boolean flags, all False on a new instance. TeamdeskRights holds one as its
' Teams part.
Namespace EmploymentRights
    Public Class TeamdeskTeamRights
        Public Property AllowDocuments As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowTasks As Boolean
        Public Property AllowLists As Boolean

        Public Property AllowEdit As Boolean


    End Class

End Namespace
