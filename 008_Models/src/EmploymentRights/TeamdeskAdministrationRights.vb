' Two edit flags, both False on a new instance, so it grants neither until set.
Namespace EmploymentRights
    Public Class TeamdeskAdministrationRights
        Public Property AllowEditBaseData As Boolean
        Public Property AllowEditRooms As Boolean
    End Class

End Namespace
