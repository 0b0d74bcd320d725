' Describes a team with its kind flags, deletion flag, display data, owning business and the Guids
' of its member employments. The two properties under the Employment marker describe one
' employment's relation to the team rather than the team itself.
Namespace Organization
    Public Class Team
        Public Property TeamUID As Guid
        Public Property Color As Integer

        Public Property IsDeleted As Boolean

        Public Property IsPlanningTeam As Boolean
        Public Property IsProjectTeam As Boolean
        Public Property IsSalesTeam As Boolean
        Public Property IsTipTeam As Boolean
        Public Property IsVacationTeam As Boolean

        Public Property Name As String
        Public Property Shortname As String
        Public Property SortId As Integer

        Public Property BusinessUID As Guid
        Public Property BusinessColor As Integer
        Public Property BusinessShortname As String

        Public Property EmploymentIds As IEnumerable(Of Guid)
        ''' <summary>
        ''' Counts EmploymentIds on each read and returns 0 when the list is Nothing. A lazily
        ''' evaluated sequence is enumerated again on every read.
        ''' </summary>
        Public ReadOnly Property MemberCount As Integer
            Get
                Return If(EmploymentIds Is Nothing, 0, EmploymentIds.Count)
            End Get
        End Property

        '#Employment
        Public Property EmploymentIsMember As Boolean
        Public Property EmploymentMemberFunction As String
        '#End
    End Class
End Namespace
