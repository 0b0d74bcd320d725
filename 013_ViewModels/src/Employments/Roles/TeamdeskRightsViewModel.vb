' Exposes one role's Teamdesk rights, stored as JSON in an employment-right record, as a flat set
' of Boolean properties for binding. Assigning RightsObject deserializes its Value into a working
' TeamdeskRights object. Each wrapper property reads or writes one flag on that object, and a real
' change raises that property's notification and marks the record changed in the repository. The
' JSON in Value stays as it was until SaveRights serializes the working object back into it.
' CreateNewRights either adds a new record filled with default rights or resets the existing
' record to those defaults, and a per-instance placeholder stands in while no record is loaded.
Imports System.Runtime.CompilerServices
Imports ViewModels.Employments.Roles.TeamdeskRightsViewModel
Imports ViewModels.Interfaces

Namespace Employments.Roles
    Partial Public Class TeamdeskRightsViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Unit of work whose EmploymentRights set receives new records from CreateNewRights and
        ''' change marks from OnRightsChanged and CreateNewRights; this class only adds and marks,
        ''' it does not commit.
        ''' </summary>
        Private _repository As Models.Employments.IEmploymentsUnitOfWork
        ''' <summary>
        ''' The loaded employment-right record, whose Value string carries the serialized
        ''' TeamdeskRights; Nothing while no record is loaded.
        ''' </summary>
        Private _rightsObject As Models.EmploymentRights.EmploymentRight
        ''' <summary>
        ''' Working rights object that every wrapper property reads and writes; the constructor
        ''' starts it on the placeholder and the TeamdeskRights setter substitutes the placeholder
        ''' for Nothing, so it is never Nothing.
        ''' </summary>
        Private _teamdeskRights As Models.EmploymentRights.TeamdeskRights
        ''' <summary>
        ''' Each TeamdeskRightsViewModel has its own instance. It stands in when no rights
        ''' record is loaded, so the wrapper getters always have an object to read. OnRightsChanged
        ''' compares against it to decide whether a change should be marked.
        ''' </summary>
        Private EmptyRights As New Models.EmploymentRights.TeamdeskRights

        ''' <summary>
        ''' Pointing at the placeholder first lets bindings read wrapper properties before any
        ''' RightsObject is assigned, instead of failing on Nothing.
        ''' </summary>
        Public Sub New(repository As Models.Employments.IEmploymentsUnitOfWork)
            _teamdeskRights = EmptyRights
            _repository = repository
        End Sub

        Public Property RightsObject As Models.EmploymentRights.EmploymentRight
            Get
                Return _rightsObject
            End Get
            Set
                ' Reassigning the same record returns here without re-reading its Value, so
                ' rewriting Value on the current record does not refresh the working object
                ' through this setter.
                If Object.Equals(_rightsObject, Value) Then Return
                _rightsObject = Value
                OnPropertyChanged(NameOf(RightsObject))
                ' HasData depends on both the record and its Value, so it is re-raised whenever
                ' the record itself is replaced.
                OnPropertyChanged(NameOf(HasData))

                ' Nothing sends the working object back to the placeholder through the
                ' TeamdeskRights setter, which also stops later toggles from being marked.
                If Value Is Nothing Then
                    TeamdeskRights = Nothing
                Else
                    ' A record with a blank Value still gets a fresh, separate instance, so edits
                    ' to it never write into the placeholder.
                    If String.IsNullOrWhiteSpace(Value.Value) Then
                        ' For example, a record with Value "" reports HasData False and shows the
                        ' new instance's flags; after a toggle and SaveRights its Value holds JSON
                        ' and HasData turns True.
                        TeamdeskRights = New Models.EmploymentRights.TeamdeskRights
                    Else
                        ' Each record gets its own deserialized instance, so edits never touch
                        ' another record's rights or the placeholder.
                        TeamdeskRights = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.EmploymentRights.TeamdeskRights)(
                            Value.Value)
                    End If
                End If

            End Set

        End Property

        ''' <summary>
        ''' True only for a loaded record with non-blank Value; a record whose Value is Nothing,
        ''' empty or whitespace reports False even though its flags can be edited.
        ''' </summary>
        Public ReadOnly Property HasData() As Boolean
            Get
                Return Not _rightsObject Is Nothing AndAlso Not String.IsNullOrWhiteSpace(_rightsObject.Value)
            End Get

        End Property

        ''' <summary>
        ''' Private, so the working object is swapped only by RightsObject and CreateNewRights; each
        ''' swap re-raises every wrapper property, because all of them read from the object that was
        ''' just replaced.
        ''' </summary>
        Private Property TeamdeskRights As Models.EmploymentRights.TeamdeskRights
            Get
                Return _teamdeskRights
            End Get
            Set
                If Object.Equals(_teamdeskRights, Value) Then Return
                ' A null value falls back to the placeholder; this covers no record, or
                ' JSON that deserializes to null. The equality check runs first, so it compares
                ' the raw value, not the substitute.
                _teamdeskRights = If(Value, EmptyRights)

                ' The wrapper names below must track the public properties; a wrapper left out of
                ' this list would keep showing the previous record's value in bound views after a
                ' swap.
                OnPropertyChanged(NameOf(TeamdeskRights))
                OnPropertyChanged(NameOf(AllowCompanyBoard))
                OnPropertyChanged(NameOf(AllowFeeds))
                OnPropertyChanged(NameOf(AllowMeTab))
                OnPropertyChanged(NameOf(AllowMyDayTab))
                OnPropertyChanged(NameOf(AllowStartTab))
                OnPropertyChanged(NameOf(AllowTeamsTab))
                OnPropertyChanged(NameOf(AllowProjectsTab))
                OnPropertyChanged(NameOf(AllowSprintsTab))
                OnPropertyChanged(NameOf(AllowMeetingsTab))
                OnPropertyChanged(NameOf(AllowReservationsTab))
                OnPropertyChanged(NameOf(TeamAllowDocuments))
                OnPropertyChanged(NameOf(TeamAllowNotes))
                OnPropertyChanged(NameOf(TeamAllowTasks))
                OnPropertyChanged(NameOf(TeamAllowLists))
                OnPropertyChanged(NameOf(ProjectsAllowTasks))
                OnPropertyChanged(NameOf(ProjectsAllowNotes))
                OnPropertyChanged(NameOf(ProjectsAllowDocuments))
                OnPropertyChanged(NameOf(ProjectsAllowMeetings))
                OnPropertyChanged(NameOf(ProjectsAllowLists))
                OnPropertyChanged(NameOf(SprintsAllowTasks))
                OnPropertyChanged(NameOf(SprintsAllowNotes))
                OnPropertyChanged(NameOf(SprintsAllowDocuments))
                OnPropertyChanged(NameOf(SprintsAllowMeetings))
                OnPropertyChanged(NameOf(SprintsAllowLists))
                OnPropertyChanged(NameOf(MeetingsAllowAgenda))
                OnPropertyChanged(NameOf(MeetingsAllowNotes))
                OnPropertyChanged(NameOf(MeetingsAllowDocuments))
                OnPropertyChanged(NameOf(MeetingsAllowServiceTrips))
                OnPropertyChanged(NameOf(MeetingsAllowLists))
                OnPropertyChanged(NameOf(AllowEnterTimes))
                OnPropertyChanged(NameOf(AllowAdministrationsTab))
                OnPropertyChanged(NameOf(AllowPlanningTab))
                OnPropertyChanged(NameOf(AllowMailTab))
                OnPropertyChanged(NameOf(TeamAllowEdit))
                OnPropertyChanged(NameOf(ProjectsAllowMails))
                OnPropertyChanged(NameOf(MeetingsAllowMails))
                OnPropertyChanged(NameOf(MeAllowMyData))
                OnPropertyChanged(NameOf(MeAllowTimes))
                OnPropertyChanged(NameOf(MeAllowLists))
                OnPropertyChanged(NameOf(MeAllowNotes))
                OnPropertyChanged(NameOf(MeAllowTasks))
                OnPropertyChanged(NameOf(MeAllowVacations))
                OnPropertyChanged(NameOf(MeAllowMails))
                OnPropertyChanged(NameOf(AdministrationAllowEditBaseData))
                OnPropertyChanged(NameOf(AdministratiomAllowEditRooms))
            End Set
        End Property

        ''' <summary>
        ''' Each wrapper follows one pattern: the getter reads one flag from the working object, and
        ''' the setter writes only when the value differs, so setting the current value again
        ''' neither raises a notification nor marks the record.
        ''' </summary>
        Public Property AllowCompanyBoard As Boolean
            Get
                Return _teamdeskRights.AllowCompanyBoard
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowCompanyBoard <> value Then
                    ' The write lands only on the deserialized object; RightsObject.Value keeps
                    ' the old JSON until SaveRights runs.
                    _teamdeskRights.AllowCompanyBoard = value
                    ' OnRightsChanged takes its property name from CallerMemberName, so here it
                    ' receives "AllowCompanyBoard" without the setter passing anything.
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowFeeds As Boolean
            Get
                Return _teamdeskRights.AllowFeeds
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowFeeds <> value Then
                    _teamdeskRights.AllowFeeds = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowMeTab As Boolean
            Get
                Return _teamdeskRights.AllowMeTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowMeTab <> value Then
                    _teamdeskRights.AllowMeTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowMyDayTab As Boolean
            Get
                Return _teamdeskRights.AllowMyDayTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowMyDayTab <> value Then
                    _teamdeskRights.AllowMyDayTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowStartTab As Boolean
            Get
                Return _teamdeskRights.AllowStartTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowStartTab <> value Then
                    _teamdeskRights.AllowStartTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowTeamsTab As Boolean
            Get
                Return _teamdeskRights.AllowTeamsTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowTeamsTab <> value Then
                    _teamdeskRights.AllowTeamsTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowProjectsTab As Boolean
            Get
                Return _teamdeskRights.AllowProjectsTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowProjectsTab <> value Then
                    _teamdeskRights.AllowProjectsTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowSprintsTab As Boolean
            Get
                Return _teamdeskRights.AllowSprintsTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowSprintsTab <> value Then
                    _teamdeskRights.AllowSprintsTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowMeetingsTab As Boolean
            Get
                Return _teamdeskRights.AllowMeetingsTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowMeetingsTab <> value Then
                    _teamdeskRights.AllowMeetingsTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowReservationsTab As Boolean
            Get
                Return _teamdeskRights.AllowReservationsTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowReservationsTab <> value Then
                    _teamdeskRights.AllowReservationsTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowEnterTimes As Boolean
            Get
                Return _teamdeskRights.AllowEnterTimes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowEnterTimes <> value Then
                    _teamdeskRights.AllowEnterTimes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        ''' <summary>
        ''' The public name AllowAdministrationsTab wraps the model member AllowAdministrationTab;
        ''' notifications, including the one from the TeamdeskRights setter, use the public name.
        ''' </summary>
        Public Property AllowAdministrationsTab As Boolean
            Get
                Return _teamdeskRights.AllowAdministrationTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowAdministrationTab <> value Then
                    _teamdeskRights.AllowAdministrationTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowPlanningTab As Boolean
            Get
                Return _teamdeskRights.AllowPlanningTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowPlanningTab <> value Then
                    _teamdeskRights.AllowPlanningTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property AllowMailTab As Boolean
            Get
                Return _teamdeskRights.AllowMailTab
            End Get
            Set(value As Boolean)
                If _teamdeskRights.AllowMailTab <> value Then
                    _teamdeskRights.AllowMailTab = value
                    OnRightsChanged()
                End If
            End Set
        End Property

#Region "Team"

        ''' <summary>
        ''' Team wrappers reach through the nested Teams object, so they rely on every
        ''' TeamdeskRights, the placeholder and deserialized ones alike, having Teams set; the same
        ''' holds for Projects, Sprints, Meetings, Me and Administration below.
        ''' </summary>
        Public Property TeamAllowDocuments As Boolean
            Get
                Return _teamdeskRights.Teams.AllowDocuments
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Teams.AllowDocuments <> value Then
                    _teamdeskRights.Teams.AllowDocuments = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property TeamAllowNotes As Boolean
            Get
                Return _teamdeskRights.Teams.AllowNotes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Teams.AllowNotes <> value Then
                    _teamdeskRights.Teams.AllowNotes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property TeamAllowTasks As Boolean
            Get
                Return _teamdeskRights.Teams.AllowTasks
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Teams.AllowTasks <> value Then
                    _teamdeskRights.Teams.AllowTasks = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property TeamAllowLists As Boolean
            Get
                Return _teamdeskRights.Teams.AllowLists
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Teams.AllowLists <> value Then
                    _teamdeskRights.Teams.AllowLists = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        ''' <summary>
        ''' GetDefaultRights does not set this flag, so records created or reset there keep whatever
        ''' value a new TeamdeskRights gives it.
        ''' </summary>
        Public Property TeamAllowEdit As Boolean
            Get
                Return _teamdeskRights.Teams.AllowEdit
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Teams.AllowEdit <> value Then
                    _teamdeskRights.Teams.AllowEdit = value
                    OnRightsChanged()
                End If
            End Set
        End Property

#End Region

#Region "Projects"

        Public Property ProjectsAllowTasks As Boolean
            Get
                Return _teamdeskRights.Projects.AllowTasks
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Projects.AllowTasks <> value Then
                    _teamdeskRights.Projects.AllowTasks = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property ProjectsAllowNotes As Boolean
            Get
                Return _teamdeskRights.Projects.AllowNotes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Projects.AllowNotes <> value Then
                    _teamdeskRights.Projects.AllowNotes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property ProjectsAllowDocuments As Boolean
            Get
                Return _teamdeskRights.Projects.AllowDocuments
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Projects.AllowDocuments <> value Then
                    _teamdeskRights.Projects.AllowDocuments = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property ProjectsAllowMeetings As Boolean
            Get
                Return _teamdeskRights.Projects.AllowMeetings
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Projects.AllowMeetings <> value Then
                    _teamdeskRights.Projects.AllowMeetings = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property ProjectsAllowLists As Boolean
            Get
                Return _teamdeskRights.Projects.AllowLists
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Projects.AllowLists <> value Then
                    _teamdeskRights.Projects.AllowLists = value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property ProjectsAllowMails As Boolean
            Get
                Return _teamdeskRights.Projects.AllowMails
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Projects.AllowMails <> value Then
                    _teamdeskRights.Projects.AllowMails = value
                    OnRightsChanged()
                End If
            End Set
        End Property
#End Region

#Region "Sprints"

        Public Property SprintsAllowTasks As Boolean
            Get
                Return _teamdeskRights.Sprints.AllowTasks
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Sprints.AllowTasks <> value Then
                    _teamdeskRights.Sprints.AllowTasks = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property SprintsAllowNotes As Boolean
            Get
                Return _teamdeskRights.Sprints.AllowNotes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Sprints.AllowNotes <> value Then
                    _teamdeskRights.Sprints.AllowNotes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property SprintsAllowDocuments As Boolean
            Get
                Return _teamdeskRights.Sprints.AllowDocuments
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Sprints.AllowDocuments <> value Then
                    _teamdeskRights.Sprints.AllowDocuments = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property SprintsAllowMeetings As Boolean
            Get
                Return _teamdeskRights.Sprints.AllowMeetings
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Sprints.AllowMeetings <> value Then
                    _teamdeskRights.Sprints.AllowMeetings = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property SprintsAllowLists As Boolean
            Get
                Return _teamdeskRights.Sprints.AllowLists
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Sprints.AllowLists <> value Then
                    _teamdeskRights.Sprints.AllowLists = value
                    OnRightsChanged()
                End If
            End Set
        End Property
#End Region

#Region "Meetings"

        Public Property MeetingsAllowAgenda As Boolean
            Get
                Return _teamdeskRights.Meetings.AllowAgenda
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Meetings.AllowAgenda <> value Then
                    _teamdeskRights.Meetings.AllowAgenda = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeetingsAllowNotes As Boolean
            Get
                Return _teamdeskRights.Meetings.AllowNotes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Meetings.AllowNotes <> value Then
                    _teamdeskRights.Meetings.AllowNotes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeetingsAllowDocuments As Boolean
            Get
                Return _teamdeskRights.Meetings.AllowDocuments
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Meetings.AllowDocuments <> value Then
                    _teamdeskRights.Meetings.AllowDocuments = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeetingsAllowServiceTrips As Boolean
            Get
                Return _teamdeskRights.Meetings.AllowServiceTrips
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Meetings.AllowServiceTrips <> value Then
                    _teamdeskRights.Meetings.AllowServiceTrips = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeetingsAllowLists As Boolean
            Get
                Return _teamdeskRights.Meetings.AllowLists
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Meetings.AllowLists <> value Then
                    _teamdeskRights.Meetings.AllowLists = value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property MeetingsAllowMails As Boolean
            Get
                Return _teamdeskRights.Meetings.AllowMails
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Meetings.AllowMails <> value Then
                    _teamdeskRights.Meetings.AllowMails = value
                    OnRightsChanged()
                End If
            End Set
        End Property
#End Region

#Region "Me"

        Public Property MeAllowMyData As Boolean
            Get
                Return _teamdeskRights.Me.AllowMyData
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowMyData <> value Then
                    _teamdeskRights.Me.AllowMyData = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeAllowTimes As Boolean
            Get
                Return _teamdeskRights.Me.AllowTimes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowTimes <> value Then
                    _teamdeskRights.Me.AllowTimes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeAllowLists As Boolean
            Get
                Return _teamdeskRights.Me.AllowLists
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowLists <> value Then
                    _teamdeskRights.Me.AllowLists = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeAllowNotes As Boolean
            Get
                Return _teamdeskRights.Me.AllowNotes
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowNotes <> value Then
                    _teamdeskRights.Me.AllowNotes = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeAllowTasks As Boolean
            Get
                Return _teamdeskRights.Me.AllowTasks
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowTasks <> value Then
                    _teamdeskRights.Me.AllowTasks = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeAllowVacations As Boolean
            Get
                Return _teamdeskRights.Me.AllowVacations
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowVacations <> value Then
                    _teamdeskRights.Me.AllowVacations = value
                    OnRightsChanged()
                End If
            End Set
        End Property


        Public Property MeAllowMails As Boolean
            Get
                Return _teamdeskRights.Me.AllowMails
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Me.AllowMails <> value Then
                    _teamdeskRights.Me.AllowMails = value
                    OnRightsChanged()
                End If
            End Set
        End Property
#End Region

#Region "Administration"

        Public Property AdministrationAllowEditBaseData As Boolean
            Get
                Return _teamdeskRights.Administration.AllowEditBaseData
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Administration.AllowEditBaseData <> value Then
                    _teamdeskRights.Administration.AllowEditBaseData = value
                    OnRightsChanged()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Wraps Administration.AllowEditRooms under the name AdministratiomAllowEditRooms, which
        ''' is also the name OnRightsChanged raises and the TeamdeskRights setter lists, so bindings
        ''' must use this spelling.
        ''' </summary>
        Public Property AdministratiomAllowEditRooms As Boolean
            Get
                Return _teamdeskRights.Administration.AllowEditRooms
            End Get
            Set(value As Boolean)
                If _teamdeskRights.Administration.AllowEditRooms <> value Then
                    _teamdeskRights.Administration.AllowEditRooms = value
                    OnRightsChanged()
                End If
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Friend, so only code in this assembly can create or reset rights for a role. Without a
        ''' record it builds one for roleId with a new Id, the Teamdesk type and serialized
        ''' defaults, adds it to the repository and assigns it through RightsObject, which
        ''' deserializes Value into a separate working object. With a record it overwrites Value
        ''' with the defaults, marks the record changed and swaps in the default object directly.
        ''' </summary>
        Friend Sub CreateNewRights(roleId As Guid)
            If _rightsObject Is Nothing Then
                Dim rights = New Models.EmploymentRights.EmploymentRight With {.Id = Guid.NewGuid(), .RoleId = roleId,
                    .Type = HumanResourcesEnums.MitarbeiterrechteTypen.Teamdesk,
                    .Value = Newtonsoft.Json.JsonConvert.SerializeObject(GetDefaultRights())}
                ' The record is added before it is assigned, so it is already in the repository's
                ' EmploymentRights when bindings first read it and when later toggles mark it.
                _repository.EmploymentRights.Add(rights)
                RightsObject = rights
            Else
                ' The same object is serialized into Value and then used as the working object, so
                ' Value and the bound flags agree at once without a SaveRights call.
                Dim newRights = GetDefaultRights()
                RightsObject.Value = Newtonsoft.Json.JsonConvert.SerializeObject(newRights)
                ' Marked here explicitly because replacing Value bypasses the wrappers and
                ' therefore OnRightsChanged.
                _repository.EmploymentRights.MarkAsChanged(_rightsObject)
                ' RightsObject still holds the same record, so assigning it again would return
                ' early; setting TeamdeskRights directly re-raises every wrapper instead.
                TeamdeskRights = newRights
            End If
        End Sub

        ''' <summary>
        ''' Shared and builds a new instance on each call, so no two records share a defaults
        ''' object. It sets to True only the flags named in its initializer and With blocks; others,
        ''' such as AllowEnterTimes, AllowMailTab, Teams.AllowEdit, Projects.AllowMails,
        ''' Meetings.AllowMails and every Me and Administration flag, keep whatever a new
        ''' TeamdeskRights holds.
        ''' </summary>
        Private Shared Function GetDefaultRights() As Models.EmploymentRights.TeamdeskRights
            Dim newRights = New Models.EmploymentRights.TeamdeskRights() With {
                    .AllowCompanyBoard = True,
                    .AllowFeeds = True,
                    .AllowMeTab = True,
                    .AllowMyDayTab = True,
                    .AllowStartTab = True,
                    .AllowTeamsTab = True,
                    .AllowMeetingsTab = True,
                    .AllowProjectsTab = True,
                    .AllowReservationsTab = True,
                    .AllowSprintsTab = True,
                    .AllowAdministrationTab = True,
                    .AllowPlanningTab = True
                }
            ' The With blocks write into nested objects, so they depend on the TeamdeskRights
            ' constructor having already created Teams, Projects, Sprints and Meetings.
            With newRights.Teams
                .AllowDocuments = True
                .AllowNotes = True
                .AllowTasks = True
                .AllowLists = True
            End With

            With newRights.Projects
                .AllowDocuments = True
                .AllowLists = True
                .AllowMeetings = True
                .AllowNotes = True
                .AllowTasks = True
            End With

            With newRights.Sprints
                .AllowDocuments = True
                .AllowLists = True
                .AllowMeetings = True
                .AllowNotes = True
                .AllowTasks = True
            End With

            With newRights.Meetings
                .AllowAgenda = True
                .AllowDocuments = True
                .AllowLists = True
                .AllowNotes = True
                .AllowServiceTrips = True
            End With
            Return newRights
        End Function

        ''' <summary>
        ''' Writes the working object back into the record's Value; with no record loaded it returns
        ''' at once, so toggles on the placeholder are discarded. It does not mark the record, which
        ''' already happened in OnRightsChanged when a flag changed.
        ''' </summary>
        Public Sub SaveRights()
            If _rightsObject Is Nothing Then Return
            ' The whole object is serialized, so every flag, including those GetDefaultRights
            ' never sets, is written into Value.
            _rightsObject.Value = Newtonsoft.Json.JsonConvert.SerializeObject(_teamdeskRights)
            ' Value may have gone from blank to JSON here, which can flip HasData from False to
            ' True.
            OnPropertyChanged(NameOf(HasData))
        End Sub

        ''' <summary>
        ''' Raises the change for the calling wrapper, then marks the record; for example, setting
        ''' MeAllowTasks from False to True calls this with propertyName "MeAllowTasks".
        ''' </summary>
        Private Sub OnRightsChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
            ' Raised before the placeholder check, so bound views reflect a toggle even when
            ' nothing is marked.
            OnPropertyChanged(propertyName)
            ' While the placeholder is current, this check skips marking, so toggles made
            ' with no record loaded never reach the repository. Passing the check also means
            ' _rightsObject is set: only a null record leaves the placeholder in place, so
            ' MarkAsChanged never receives Nothing from here.
            If Not Object.Equals(_teamdeskRights, EmptyRights) Then
                _repository.EmploymentRights.MarkAsChanged(_rightsObject)
                ' HasChanges is set only together with MarkAsChanged here, so toggles on the
                ' placeholder leave it untouched, while CreateNewRights marks the record without
                ' setting it.
                HasChanges = True
            End If
        End Sub
    End Class

End Namespace
