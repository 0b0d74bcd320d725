' Groups two page flags with employee and leader rights objects; every Boolean starts False until
' set.
Namespace EmploymentRights
    Public Class TeamOnlineRights
        Public Property AllowEmployeePages As Boolean
        Public Property AllowLeaderPages As Boolean
        ''' <summary>
        ''' Unlike in TeamdeskRights, both rights objects start as Nothing, so check them before
        ''' reading their flags.
        ''' </summary>
        Public Property EmployeeRights As TeamOnlineEmployeeRights

        Public Property LeaderRights As TeamOnlineLeaderRights

    End Class

End Namespace
