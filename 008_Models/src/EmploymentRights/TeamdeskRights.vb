' Combines fourteen top-level Boolean flags with six nested rights objects for the Teams,
' Projects, Sprints, Meetings, Me and Administration areas. Each nested object is created with the
' instance. Each setter replaces Nothing with a fresh default object, so the getters never return
' Nothing. Callers can therefore read a nested flag such as rights.Teams.AllowEdit without a null
' check. Every flag, top-level or nested, starts False.
Namespace EmploymentRights
    Public Class TeamdeskRights
        ''' <summary>
        ''' Field initialisers create all six nested objects up front, so a new TeamdeskRights
        ''' already holds them with every flag False.
        ''' </summary>
        Private _teams As New TeamdeskTeamRights
        Private _projects As New TeamdeskProjectsRights
        Private _sprints As New TeamdeskSprintsRights
        Private _meetings As New TeamdeskMeetingsRights
        Private _me As New TeamdeskMeRights
        Private _administration As New TeamdeskAdministrationRights

        ''' <summary>
        ''' Auto-properties default to False, so a fresh instance grants none of these until each is
        ''' set.
        ''' </summary>
        Public Property AllowCompanyBoard As Boolean
        Public Property AllowFeeds As Boolean
        Public Property AllowMeTab As Boolean
        Public Property AllowMyDayTab As Boolean
        Public Property AllowStartTab As Boolean
        Public Property AllowTeamsTab As Boolean
        Public Property AllowProjectsTab As Boolean
        Public Property AllowSprintsTab As Boolean
        Public Property AllowMeetingsTab As Boolean
        Public Property AllowReservationsTab As Boolean
        Public Property AllowAdministrationTab As Boolean
        Public Property AllowPlanningTab As Boolean
        Public Property AllowMailTab As Boolean
        Public Property AllowEnterTimes As Boolean

        Public Property Teams() As TeamdeskTeamRights
            Get
                Return _teams
            End Get
            Set(value As TeamdeskTeamRights)
                ' Assigning Nothing stores a new default object instead of Nothing. For example,
                ' after Teams = Nothing, Teams.AllowEdit reads False rather than throwing.
                _teams = If(value, New TeamdeskTeamRights)
            End Set
        End Property

        Public Property Projects() As TeamdeskProjectsRights
            Get
                Return _projects
            End Get
            Set(value As TeamdeskProjectsRights)
                _projects = If(value, New TeamdeskProjectsRights)
            End Set
        End Property

        Public Property Sprints() As TeamdeskSprintsRights
            Get
                Return _sprints
            End Get
            Set(value As TeamdeskSprintsRights)
                _sprints = If(value, New TeamdeskSprintsRights)
            End Set
        End Property

        Public Property Meetings() As TeamdeskMeetingsRights
            Get
                Return _meetings
            End Get
            Set(value As TeamdeskMeetingsRights)
                _meetings = If(value, New TeamdeskMeetingsRights)
            End Set
        End Property

        ''' <summary>
        ''' The brackets escape the keyword Me so it can serve as a property name. Callers write
        ''' rights.Me.
        ''' </summary>
        Public Property [Me]() As TeamdeskMeRights
            Get
                Return _me
            End Get
            Set(value As TeamdeskMeRights)
                _me = If(value, New TeamdeskMeRights)
            End Set
        End Property

        Public Property Administration() As TeamdeskAdministrationRights
            Get
                Return _administration
            End Get
            Set(value As TeamdeskAdministrationRights)
                ' Follows the same Nothing-to-default rule as the other five nested setters, which
                ' keeps the non-Nothing guarantee for Administration.
                _administration = If(value, New TeamdeskAdministrationRights)
            End Set
        End Property

    End Class

End Namespace
