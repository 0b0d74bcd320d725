' Records a team's folder membership keyed by ProjectId, with team name and color, a function text
' and optional validity dates.
Namespace TaskManagement
Public Class TaskFolderTeamMembership
    Public Property MembershipId As Guid
    Public Property TeamId As Guid
    Public Property TeamName As String
    Public Property TeamColor As Integer
    Public Property ProjectId As Guid
    Public Property ValidFrom As Date?
    Public Property ValidUntil As Date?
    Public Property [Function] As String
End Class
End Namespace
