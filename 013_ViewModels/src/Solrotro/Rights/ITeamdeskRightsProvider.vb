Namespace Solrotro.Rights
    ''' <summary>
    ''' Gives the teamdesk rights of the signed-in user.
    ''' </summary>
    Public Interface ITeamdeskRightsProvider
        ReadOnly Property Rights As Models.EmploymentRights.TeamdeskRights
    End Interface
End Namespace
