' Declares lookups of a user's rights and right assignments by user id, and a login lookup that
' returns a User from credentials.
Imports Models.Users

Namespace Users
    Public Interface IGetUserRightsCommand


        Function GetUserRightAssignments(userId As Guid) As UserRightAssignments
        Function GetUserRights(userId As Guid) As UserRights
    End Interface

    Public Interface ILoginUserCommand


        Function GetUserInformation(userName As String, password As String) As User

        ''' <summary>
        ''' Overload with an added role UID; callers without a role use the two-argument form.
        ''' </summary>
        Function GetUserInformation(userName As String, password As String, userRoleUID As Guid) As User
    End Interface
End Namespace
