' Defines the task-management models: a job action record with a derived duration and a copy
' routine, a filter describing which jobs to query, a project participant record, and a
' per-project rights object. ProjectRights combines its three rights enums with the project,
' employment and team identifiers it holds to decide whether a given TaskData may be read, edited
' or deleted. Permission to create depends only on the write flags. Write flags are tested by bit
' masking, so WriteRight can carry several permissions at once.
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace TaskManagement

    Public Class JobAction

        Public Property ActionUID As Guid

        Public Property ActionEnd As Date?
        Public Property ActionStart As Date?
        Public Property Deadline As Date?

        ''' <summary>
        ''' Elapsed hours between ActionStart and ActionEnd as a fractional number, or 0 when either
        ''' end is missing; for example, a start of 08:00 and an end of 10:30 on the same day gives
        ''' 2.5.
        ''' </summary>
        Public ReadOnly Property Duration As Double
            Get
                If ActionEnd Is Nothing OrElse ActionStart Is Nothing Then
                    Return 0
                End If

                ' Subtracting two Date values yields a TimeSpan, so TotalHours includes the
                ' minutes and seconds as a fraction.
                Dim span As TimeSpan = ActionEnd.Value - ActionStart.Value

                Return span.TotalHours
            End Get
        End Property

        Public Property State As TaskActionStatus

        Public Property Text As String
        Public Property Title As String

        Public Property CustomerUID As Guid?
        Public Property CustomerName As String
        Public Property CustomerProjectUID As Guid?
        Public Property CustomerProjectName As String
        Public Property CustomerContactPersonUID As Guid?
        Public Property CustomerContactPersonName As String

        Public Property CreatorUID As Guid

        Public Property EditorUID As Guid
        Public Property EditorName As String
        Public Property EditorShortname As String

        Public Property JobUID As Guid
        Public Property JobName As String


        Public Property RemindAt As Date?
        Public Property RemindLevel As NotificationLevel

        Public Property TypeUID As Guid?
        Public Property TypeIcon As Byte()
        Public Property TypeName As String
        Public Property TypeShortname As String

        ''' <summary>
        ''' Overwrites this instance's properties with the listed values from action, and does
        ''' nothing when action is Nothing. TypeIcon is assigned by reference, so both objects then
        ''' share the same byte array.
        ''' </summary>
        Public Sub CopyFrom(action As JobAction)
            If action Is Nothing Then Return

            ActionUID = action.ActionUID

            ActionEnd = action.ActionEnd
            ActionStart = action.ActionStart

            CustomerContactPersonName = action.CustomerContactPersonName
            CustomerContactPersonUID = action.CustomerContactPersonUID
            CustomerName = action.CustomerName
            CustomerProjectName = action.CustomerProjectName
            CustomerProjectUID = action.CustomerProjectUID
            CustomerUID = action.CustomerUID

            Deadline = action.Deadline

            EditorName = action.EditorName
            EditorShortname = action.EditorShortname
            EditorUID = action.EditorUID

            JobName = action.JobName
            JobUID = action.JobUID

            RemindAt = action.RemindAt
            RemindLevel = action.RemindLevel

            State = action.State

            Text = action.Text
            Title = action.Title

            TypeIcon = action.TypeIcon
            TypeName = action.TypeName
            TypeShortname = action.TypeShortname
            TypeUID = action.TypeUID
        End Sub

    End Class

    ''' <summary>
    ''' Query options for job lists. EmploymentUID names the person whose created, edited or
    ''' observed jobs are selected through the three Boolean flags.
    ''' </summary>
    Public Class JobsFilter

        Public Property EmploymentUID As Guid?
        Public Property CreatedByEmployment As Boolean
        Public Property EditedByEmployment As Boolean
        Public Property ObservedByEmployment As Boolean

        Public Property CreatedFrom As Date?
        Public Property CreatedTo As Date?
        ''' <summary>
        ''' Counts as active when either bound is set, so a range that is open at one end still
        ''' filters. FilterDeadline and FilterReminder follow the same rule for their bounds.
        ''' </summary>
        Public ReadOnly Property FilterCreation As Boolean
            Get
                Return CreatedFrom IsNot Nothing OrElse CreatedTo IsNot Nothing
            End Get
        End Property

        Public Property DeadlineFrom As Date?
        Public Property DeadlineTo As Date?
        Public ReadOnly Property FilterDeadline As Boolean
            Get
                Return DeadlineFrom IsNot Nothing OrElse DeadlineTo IsNot Nothing
            End Get
        End Property

        Public Property ReminderFrom As Date?
        Public Property ReminderTo As Date?
        Public ReadOnly Property FilterReminder As Boolean
            Get
                Return ReminderFrom IsNot Nothing OrElse ReminderTo IsNot Nothing
            End Get
        End Property

        Public Property IncludeFinishedJobs As Boolean
        Public Property IncludeFutureJobs As Boolean

    End Class

    ''' <summary>
    ''' A plain record describing a person taking part in a project. The colours are stored as
    ''' Integer values.
    ''' </summary>
    Public Class ProjectParticipant

        Public Property ParticipantUID As Guid
        Public Property Name As String

        Public Property StartDay As Date?
        Public Property EndDay As Date?

        Public Property Foto As Byte()
        Public Property [Function] As String

        Public Property FactoryName As String
        Public Property FactoryColor As Integer

        Public Property DepartmentName As String
        Public Property DepartmentColor As Integer

        Public Property UnitUID As Guid
        Public Property UnitColor As Integer

    End Class

    ''' <summary>
    ''' Holds the rights that one employment, optionally through a team, has within one project. The
    ''' Can methods evaluate these rights against individual tasks.
    ''' </summary>
    Public Class ProjectRights

        Public Property ProjectUID As Guid
        Public Property EmploymentUID As Guid
        Public Property TeamUID As Guid?

        ''' <summary>
        ''' Entscheidet über das Leserecht als ganzes
        ''' - Liste der Projekte
        ''' </summary>
        Public Property ReadRight As ProjektRechteLesen

        ''' <summary>
        ''' Entscheidet über das Lösch-recht
        ''' </summary>
        Public Property DeleteRight As ProjektRechteLöschen

        ''' <summary>
        ''' Entscheidet welche Funktionalität dem User zur Verfügung steht
        ''' - Bearbeiten
        ''' - Neue Aufträge erstellen
        ''' </summary>
        Public Property WriteRight As ProjektRechteSchreiben

#Region "Write"

        ''' <summary>
        ''' The And masks out all other flags, so this is True whenever NeueAufträgeErstellen is
        ''' set, whatever else WriteRight holds. The next two properties test their own flags the
        ''' same way.
        ''' </summary>
        Public ReadOnly Property AllowCreateTasks As Boolean
            Get
                Return (WriteRight And ProjektRechteSchreiben.NeueAufträgeErstellen) = ProjektRechteSchreiben.NeueAufträgeErstellen
            End Get
        End Property

        Public ReadOnly Property AllowEditOwn As Boolean
            Get
                Return (WriteRight And ProjektRechteSchreiben.EigeneBearbeiten) = ProjektRechteSchreiben.EigeneBearbeiten
            End Get
        End Property

        Public ReadOnly Property AllowEditOthers As Boolean
            Get
                Return (WriteRight And ProjektRechteSchreiben.FremdeBearbeiten) = ProjektRechteSchreiben.FremdeBearbeiten
            End Get
        End Property

#End Region

#Region "Read"
        Public Function CanRead(task As TaskData) As Boolean
            ' A task from another project is never readable, whatever the read right is.
            If task Is Nothing OrElse task.ProjectUID <> Me.ProjectUID Then Return False

            Dim isEditor As Boolean = task.EditorUID IsNot Nothing AndAlso task.EditorUID.Value = Me.EmploymentUID
            ' A team match needs both team UIDs to be present, so a user without a team never
            ' matches through a team.
            Dim isTeamMember As Boolean = task.TeamUID IsNot Nothing AndAlso Me.TeamUID IsNot Nothing AndAlso task.TeamUID.Value = Me.TeamUID.Value
            Dim isObserver As Boolean = task.ObserverUID IsNot Nothing AndAlso task.ObserverUID.Value = Me.EmploymentUID
            Dim isAssistent As Boolean = task.AssistentUID IsNot Nothing AndAlso task.AssistentUID.Value = Me.EmploymentUID

            ' Ganzes_Projekt grants every task in the project. Nur_zugeteilte_Aufträge requires
            ' the user to be editor, team member, observer or assistant; being the creator alone
            ' does not count. Any other read right returns False.
            Select Case Me.ReadRight
                Case ProjektRechteLesen.Ganzes_Projekt
                    Return True
                Case ProjektRechteLesen.Nur_zugeteilte_Aufträge
                    Return isEditor OrElse isTeamMember OrElse isObserver OrElse isAssistent
            End Select

            Return False
        End Function

#End Region

#Region "Create"

        ''' <summary>
        ''' Depends only on the write flags; no task or project is checked.
        ''' </summary>
        Public Function CanCreateTask() As Boolean
            Return _
                Me.AllowCreateTasks
        End Function

#End Region

#Region "Edit"

        Public Function CanEdit(task As TaskData) As Boolean
            If task Is Nothing Then Return False

            ' The checks below run in order, and the first match returns True. For example,
            ' consider a task with no editor and no team, where the user is not the creator but
            ' has AllowEditOthers. The third check fails because has_editor is False, but the last
            ' check succeeds because isTeamMember is False.
            Dim has_editor As Boolean = task.EditorUID IsNot Nothing
            Dim isEditor As Boolean = has_editor AndAlso task.EditorUID.Value = Me.EmploymentUID
            Dim isCreator As Boolean = task.CreatorUID = Me.EmploymentUID
            Dim isTeamMember As Boolean = task.TeamUID IsNot Nothing AndAlso Me.TeamUID IsNot Nothing AndAlso task.TeamUID.Value = Me.TeamUID.Value

            'Erstellen
            If isCreator Then Return True

            '[X] Eigene editierbar
            If isEditor AndAlso Me.AllowEditOwn Then Return True

            '[X] Fremde editierbar (teilweise)
            If has_editor AndAlso Not isEditor AndAlso Me.AllowEditOthers Then Return True

            '[X] Eigene editierbar (Team)
            If isTeamMember AndAlso Me.AllowEditOwn Then Return True

            '[X] Fremde editierbar (teilweise) (Team)
            If Not isTeamMember AndAlso Me.AllowEditOthers Then Return True

            ' Reached only when none of the creator, own or foreign edit rules applied.
            Return False
        End Function

#End Region

        Public Function CanDelete(task As TaskData) As Boolean
            ' A null task is rejected before Alles is considered, so Alles grants deletion only
            ' for actual tasks.
            If task Is Nothing OrElse Me.DeleteRight = ProjektRechteLöschen.Nichts Then Return False
            If Me.DeleteRight = ProjektRechteLöschen.Alles Then Return True

            Dim isEditor As Boolean = task.EditorUID IsNot Nothing AndAlso task.EditorUID.Value = Me.EmploymentUID
            ' A creator may delete under every right other than Nichts, because the creator check
            ' below runs before the Select.
            Dim isCreator As Boolean = task.CreatorUID = Me.EmploymentUID
            Dim isTeamMember As Boolean = task.TeamUID IsNot Nothing AndAlso Me.TeamUID IsNot Nothing AndAlso task.TeamUID.Value = Me.TeamUID.Value

            'Erstellen
            If isCreator Then Return True

            ' Nur_eigene allows deletion when the user is the editor or shares the task's team. A
            ' creator has already returned True above, so Nur_vom_Ersteller returns False for
            ' everyone who reaches this point. Any other right also ends in False.
            Select Case Me.DeleteRight
                Case ProjektRechteLöschen.Nur_eigene
                    Return isEditor OrElse isTeamMember
                Case ProjektRechteLöschen.Nur_vom_Ersteller
                    Return task.CreatorUID = Me.EmploymentUID
            End Select

            Return False
        End Function
    End Class

End Namespace
