' Holds one employment's membership in a team, with display name and icon, an optional validity
' range with a limit flag, sort keys and a function text.
Namespace Organization
    Public Class TeamMember
        Public Property TeamId As Guid
        Public Property EmploymentId As Guid

        Public Property EmploymentName As String
        Public Property EmploymentIcon As Byte()

        Public Property ValidFrom As Date?
        Public Property ValidUntil As Date?
        Public Property IsLimited As Boolean

        Public Property SortPrefix As String
        Public Property SortId As Integer

        ''' <summary>
        ''' The brackets are needed because Function is a reserved word in Visual Basic.
        ''' </summary>
        Public Property [Function] As String
    End Class
End Namespace
