' Gets the event permissions that apply to the user with the given id.
Imports Models.Events.Permissions
Namespace EventManagement.Commands
    Public Interface IGetEventPermissionsCommand

#Region "Methods"
        Function GetUserPermissions(userId As Guid) As EventPermissions
#End Region

    End Interface
End Namespace
