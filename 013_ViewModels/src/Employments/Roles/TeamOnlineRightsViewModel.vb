' Edits the TeamOnline rights that are stored as JSON text in the Value of an EmploymentRight
' record, and exposes each flag of the employee and leader sections as a bindable property.
' Assigning RightsObject parses that text into the working object _rights, which raises a change
' notice for every flag and rebuilds the subright list. Flag setters write straight into _rights
' and, through OnRightsChanged, mark the record as changed in the unit of work. The record's JSON
' is rewritten only by SaveRights or CreateNewRights, so flag edits reach Value only after one of
' those runs. SelectedRootRight picks a root right by a prefixed name, and LoadSubrights fills
' Subrights, whose items' change events are routed back through OnRightsChanged.
Imports System.Runtime.CompilerServices
Imports Models.Common.Collections
Imports Models.EmploymentRights

Namespace Employments.Roles
    Partial Public Class TeamOnlineRightsViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Unit of work whose EmploymentRights set receives new records in CreateNewRights and
        ''' change marks in CreateNewRights and OnRightsChanged.
        ''' </summary>
        Private _repository As Models.Employments.IEmploymentsUnitOfWork
        ''' <summary>
        ''' The stored record being edited. While it is Nothing, flag edits change only _rights in
        ''' memory and are neither marked nor saved.
        ''' </summary>
        Private _rightsObject As EmploymentRight
        ''' <summary>
        ''' Starts on an empty object of its own, so every getter has an object to read before any
        ''' RightsObject is assigned.
        ''' </summary>
        Private _rights As TeamOnlineRights = CreateEmptyRights()
        ''' <summary>
        ''' Root right name chosen for the subright list, such as "EmployeeAbsences". Its prefix
        ''' picks the employee or leader section, and the rest is the root name passed to
        ''' SubrightCommands.
        ''' </summary>
        Private _selectedRootRight As String
        ''' <summary>
        ''' Compared with the start of SelectedRootRight. Its length of 8 is also where the root
        ''' name is cut off.
        ''' </summary>
        Private Const EmployeeRightPrefix As String = "Employee"
        ''' <summary>
        ''' Checked only after the employee prefix fails. Its length of 6 marks where the root name
        ''' starts.
        ''' </summary>
        Private Const LeaderRightPrefix As String = "Leader"

        ''' <summary>
        ''' Starts empty rather than Nothing, so the Subrights setter has a collection to walk when
        ''' it removes handlers on the first replacement.
        ''' </summary>
        Private _subrights As New ObservableCollection(Of SelectableSubright)
        ''' <summary>
        ''' A new object on each call stands for "no rights loaded", so no two instances share one.
        ''' </summary>
        Private Shared Function CreateEmptyRights() As TeamOnlineRights
            ' Both sections are filled in, because every flag getter reads through EmployeeRights
            ' or LeaderRights without a Nothing check.
            Return New TeamOnlineRights With {
                .EmployeeRights = New TeamOnlineEmployeeRights,
                .LeaderRights = New TeamOnlineLeaderRights
            }
        End Function

        ''' <summary>
        ''' The repository is stored without a check. It is first used when CreateNewRights runs or
        ''' when a tracked edit calls OnRightsChanged.
        ''' </summary>
        Public Sub New(repository As Models.Employments.IEmploymentsUnitOfWork)
            _repository = repository
        End Sub

        ''' <summary>
        ''' Assigning loads the record's JSON into the working object. Assigning the same record
        ''' again changes nothing, so a reload needs a different object, or Nothing, to be assigned
        ''' first.
        ''' </summary>
        Public Property RightsObject As EmploymentRight
            Get
                Return _rightsObject
            End Get
            Set
                If Not Equals(_rightsObject, Value) Then
                    _rightsObject = Value
                    ' These notices fire before _rights is replaced, so a handler reacting to
                    ' RightsObject still reads the old flag values.
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(HasData))
                    ' There are three cases. Nothing falls back to a fresh empty object. A blank
                    ' Value gets a fresh, separate object, so edits to it are tracked. Otherwise
                    ' the JSON is parsed, and malformed JSON throws from Newtonsoft.
                    If Value Is Nothing Then
                        ' Goes through the TeamOnlineRights setter, which raises every flag notice
                        ' and rebuilds Subrights as well.
                        TeamOnlineRights = Nothing
                    ElseIf String.IsNullOrWhiteSpace(Value.Value) Then
                        TeamOnlineRights = New TeamOnlineRights With {
                        .EmployeeRights = New TeamOnlineEmployeeRights,
                        .LeaderRights = New TeamOnlineLeaderRights
                    }
                    Else
                        ' A JSON literal "null" deserializes to Nothing, which the
                        ' TeamOnlineRights setter replaces with a fresh empty object.
                        TeamOnlineRights = Newtonsoft.Json.JsonConvert.DeserializeObject(Of TeamOnlineRights)(Value.Value)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' True only for a record whose Value holds non-blank text. A record holding only spaces
        ''' counts as having no data, even though it loads as an empty rights object.
        ''' </summary>
        Public ReadOnly Property HasData As Boolean
            Get
                Return _rightsObject IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_rightsObject.Value)
            End Get
        End Property

        ''' <summary>
        ''' This is the single place where the working object is swapped. Because every flag getter
        ''' reads through _rights, each flag needs its own notice here, and then Subrights is
        ''' rebuilt against the new object.
        ''' </summary>
        Private Property TeamOnlineRights As TeamOnlineRights
            Get
                Return _rights
            End Get
            Set
                If Not Equals(_rights, Value) Then
                    ' Keeps the rule that _rights is never Nothing, which the flag getters and
                    ' LoadSubrights depend on.
                    _rights = If(Value, CreateEmptyRights())
                    OnPropertyChanged(NameOf(AllowEmployeePages))
                    OnPropertyChanged(NameOf(AllowLeaderPages))
                    OnPropertyChanged(NameOf(EmployeeAllowAbsences))
                    OnPropertyChanged(NameOf(EmployeeAllowEvents))
                    OnPropertyChanged(NameOf(EmployeeAllowMeetings))
                    OnPropertyChanged(NameOf(EmployeeAllowMessages))
                    OnPropertyChanged(NameOf(EmployeeAllowNotes))
                    OnPropertyChanged(NameOf(EmployeeAllowPlans))
                    OnPropertyChanged(NameOf(EmployeeAllowStartpage))
                    OnPropertyChanged(NameOf(EmployeeAllowTasks))
                    OnPropertyChanged(NameOf(EmployeeAllowTimeAccounts))
                    OnPropertyChanged(NameOf(EmployeeAllowTimeClock))
                    OnPropertyChanged(NameOf(EmployeeAllowWishes))
                    OnPropertyChanged(NameOf(EmployeeAllowWorktimes))
                    OnPropertyChanged(NameOf(EmployeeAllowCorrection))
                    OnPropertyChanged(NameOf(EmployeeAllowFreeCommitments))
                    OnPropertyChanged(NameOf(EmployeeAllowSwap))
                    OnPropertyChanged(NameOf(EmployeeAllowChat))
                    OnPropertyChanged(NameOf(EmployeeAllowChecklists))
                    OnPropertyChanged(NameOf(EmployeeAllowInfoboard))
                    OnPropertyChanged(NameOf(EmployeeAllowNecessaryDocuments))
                    OnPropertyChanged(NameOf(LeaderAllowAbsences))
                    OnPropertyChanged(NameOf(LeaderAllowEmployeeList))
                    OnPropertyChanged(NameOf(LeaderAllowMessages))
                    OnPropertyChanged(NameOf(LeaderAllowNotes))
                    OnPropertyChanged(NameOf(LeaderAllowPresences))
                    OnPropertyChanged(NameOf(LeaderAllowProductivity))
                    OnPropertyChanged(NameOf(LeaderAllowStartpage))
                    OnPropertyChanged(NameOf(LeaderAllowTasks))
                    OnPropertyChanged(NameOf(LeaderAllowSwap))
                    OnPropertyChanged(NameOf(LeaderAllowChat))
                    OnPropertyChanged(NameOf(LeaderAllowAnalysis))
                    OnPropertyChanged(NameOf(LeaderAllowEditTeams))
                    ' Runs after the swap, so new subright items are built from the new object.
                    ' With no root selected, the old list is left in place.
                    LoadSubrights()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every flag follows this pattern. The setter writes only on a real change, so setting an
        ''' equal value raises no notice and does not mark the record. CallerMemberName passes
        ''' "AllowEmployeePages" to OnRightsChanged.
        ''' </summary>
        Public Property AllowEmployeePages As Boolean
            Get
                Return _rights.AllowEmployeePages
            End Get
            Set
                If _rights.AllowEmployeePages <> Value Then
                    _rights.AllowEmployeePages = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property AllowLeaderPages As Boolean
            Get
                Return _rights.AllowLeaderPages
            End Get
            Set
                If _rights.AllowLeaderPages <> Value Then
                    _rights.AllowLeaderPages = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The employee flags forward to _rights.EmployeeRights, so after TeamOnlineRights is
        ''' swapped they read and write the new object without any extra wiring.
        ''' </summary>
        Public Property EmployeeAllowAbsences As Boolean
            Get
                Return _rights.EmployeeRights.AllowAbsences
            End Get
            Set
                If _rights.EmployeeRights.AllowAbsences <> Value Then
                    _rights.EmployeeRights.AllowAbsences = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowEvents As Boolean
            Get
                Return _rights.EmployeeRights.AllowEvents
            End Get
            Set
                If _rights.EmployeeRights.AllowEvents <> Value Then
                    _rights.EmployeeRights.AllowEvents = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowMeetings As Boolean
            Get
                Return _rights.EmployeeRights.AllowMeetings
            End Get
            Set
                If _rights.EmployeeRights.AllowMeetings <> Value Then
                    _rights.EmployeeRights.AllowMeetings = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowMessages As Boolean
            Get
                Return _rights.EmployeeRights.AllowMessages
            End Get
            Set
                If _rights.EmployeeRights.AllowMessages <> Value Then
                    _rights.EmployeeRights.AllowMessages = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowNotes As Boolean
            Get
                Return _rights.EmployeeRights.AllowNotes
            End Get
            Set
                If _rights.EmployeeRights.AllowNotes <> Value Then
                    _rights.EmployeeRights.AllowNotes = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowPlans As Boolean
            Get
                Return _rights.EmployeeRights.AllowPlans
            End Get
            Set
                If _rights.EmployeeRights.AllowPlans <> Value Then
                    _rights.EmployeeRights.AllowPlans = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowStartpage As Boolean
            Get
                Return _rights.EmployeeRights.AllowStartpage
            End Get
            Set
                If _rights.EmployeeRights.AllowStartpage <> Value Then
                    _rights.EmployeeRights.AllowStartpage = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowTasks As Boolean
            Get
                Return _rights.EmployeeRights.AllowTasks
            End Get
            Set
                If _rights.EmployeeRights.AllowTasks <> Value Then
                    _rights.EmployeeRights.AllowTasks = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowTimeAccounts As Boolean
            Get
                Return _rights.EmployeeRights.AllowTimeAccounts
            End Get
            Set
                If _rights.EmployeeRights.AllowTimeAccounts <> Value Then
                    _rights.EmployeeRights.AllowTimeAccounts = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowTimeClock As Boolean
            Get
                Return _rights.EmployeeRights.AllowTimeClock
            End Get
            Set
                If _rights.EmployeeRights.AllowTimeClock <> Value Then
                    _rights.EmployeeRights.AllowTimeClock = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowWishes As Boolean
            Get
                Return _rights.EmployeeRights.AllowWishes
            End Get
            Set
                If _rights.EmployeeRights.AllowWishes <> Value Then
                    _rights.EmployeeRights.AllowWishes = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowWorktimes As Boolean
            Get
                Return _rights.EmployeeRights.AllowWorktimes
            End Get
            Set
                If _rights.EmployeeRights.AllowWorktimes <> Value Then
                    _rights.EmployeeRights.AllowWorktimes = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The view-model name is singular but the model field is AllowCorrections. Notices and
        ''' change tracking use the view-model name, EmployeeAllowCorrection.
        ''' </summary>
        Public Property EmployeeAllowCorrection As Boolean
            Get
                Return _rights.EmployeeRights.AllowCorrections
            End Get
            Set
                If _rights.EmployeeRights.AllowCorrections <> Value Then
                    _rights.EmployeeRights.AllowCorrections = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowFreeCommitments As Boolean
            Get
                Return _rights.EmployeeRights.AllowFreeCommitments
            End Get
            Set
                If _rights.EmployeeRights.AllowFreeCommitments <> Value Then
                    _rights.EmployeeRights.AllowFreeCommitments = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowSwap As Boolean
            Get
                Return _rights.EmployeeRights.AllowSwap
            End Get
            Set
                If _rights.EmployeeRights.AllowSwap <> Value Then
                    _rights.EmployeeRights.AllowSwap = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowChat As Boolean
            Get
                Return _rights.EmployeeRights.AllowChat
            End Get
            Set
                If _rights.EmployeeRights.AllowChat <> Value Then
                    _rights.EmployeeRights.AllowChat = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowChecklists As Boolean
            Get
                Return _rights.EmployeeRights.AllowChecklists
            End Get
            Set
                If _rights.EmployeeRights.AllowChecklists <> Value Then
                    _rights.EmployeeRights.AllowChecklists = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowInfoboard As Boolean
            Get
                Return _rights.EmployeeRights.AllowInfoboard
            End Get
            Set
                If _rights.EmployeeRights.AllowInfoboard <> Value Then
                    _rights.EmployeeRights.AllowInfoboard = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property EmployeeAllowNecessaryDocuments As Boolean
            Get
                Return _rights.EmployeeRights.AllowNecessaryDocuments
            End Get
            Set
                If _rights.EmployeeRights.AllowNecessaryDocuments <> Value Then
                    _rights.EmployeeRights.AllowNecessaryDocuments = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The leader flags forward to _rights.LeaderRights in the same way the employee flags use
        ''' EmployeeRights.
        ''' </summary>
        Public Property LeaderAllowAbsences As Boolean
            Get
                Return _rights.LeaderRights.AllowAbsences
            End Get
            Set
                If _rights.LeaderRights.AllowAbsences <> Value Then
                    _rights.LeaderRights.AllowAbsences = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowEmployeeList As Boolean
            Get
                Return _rights.LeaderRights.AllowEmployeeList
            End Get
            Set
                If _rights.LeaderRights.AllowEmployeeList <> Value Then
                    _rights.LeaderRights.AllowEmployeeList = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowMessages As Boolean
            Get
                Return _rights.LeaderRights.AllowMessages
            End Get
            Set
                If _rights.LeaderRights.AllowMessages <> Value Then
                    _rights.LeaderRights.AllowMessages = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowNotes As Boolean
            Get
                Return _rights.LeaderRights.AllowNotes
            End Get
            Set
                If _rights.LeaderRights.AllowNotes <> Value Then
                    _rights.LeaderRights.AllowNotes = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowPresences As Boolean
            Get
                Return _rights.LeaderRights.AllowPresences
            End Get
            Set
                If _rights.LeaderRights.AllowPresences <> Value Then
                    _rights.LeaderRights.AllowPresences = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowProductivity As Boolean
            Get
                Return _rights.LeaderRights.AllowProductivity
            End Get
            Set
                If _rights.LeaderRights.AllowProductivity <> Value Then
                    _rights.LeaderRights.AllowProductivity = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowStartpage As Boolean
            Get
                Return _rights.LeaderRights.AllowStartpage
            End Get
            Set
                If _rights.LeaderRights.AllowStartpage <> Value Then
                    _rights.LeaderRights.AllowStartpage = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowTasks As Boolean
            Get
                Return _rights.LeaderRights.AllowTasks
            End Get
            Set
                If _rights.LeaderRights.AllowTasks <> Value Then
                    _rights.LeaderRights.AllowTasks = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowSwap As Boolean
            Get
                Return _rights.LeaderRights.AllowSwap
            End Get
            Set
                If _rights.LeaderRights.AllowSwap <> Value Then
                    _rights.LeaderRights.AllowSwap = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowChat As Boolean
            Get
                Return _rights.LeaderRights.AllowChat
            End Get
            Set
                If _rights.LeaderRights.AllowChat <> Value Then
                    _rights.LeaderRights.AllowChat = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        Public Property LeaderAllowAnalysis As Boolean
            Get
                Return _rights.LeaderRights.AllowAnalysis
            End Get
            Set
                If _rights.LeaderRights.AllowAnalysis <> Value Then
                    _rights.LeaderRights.AllowAnalysis = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' A flag added after this one also needs a NameOf notice in the TeamOnlineRights setter.
        ''' Without it, bindings keep showing the previous record's value after a reload.
        ''' </summary>
        Public Property LeaderAllowEditTeams As Boolean
            Get
                Return _rights.LeaderRights.AllowEditTeams
            End Get
            Set
                If _rights.LeaderRights.AllowEditTeams <> Value Then
                    _rights.LeaderRights.AllowEditTeams = Value
                    OnRightsChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' A change also notifies IsRootRightSelected and rebuilds Subrights for the new root.
        ''' </summary>
        Public Property SelectedRootRight As String
            Get
                Return _selectedRootRight
            End Get
            Set
                If Not Equals(_selectedRootRight, Value) Then
                    _selectedRootRight = Value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(IsRootRightSelected))
                    LoadSubrights()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Spaces alone count as no selection. In that case LoadSubrights leaves Subrights as it
        ''' is.
        ''' </summary>
        Public ReadOnly Property IsRootRightSelected As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(_selectedRootRight)
            End Get
        End Property

        ''' <summary>
        ''' Splits the selected name into a section prefix and a root name, and asks
        ''' SubrightCommands for that section's items. The result replaces Subrights, so handlers
        ''' are moved onto the new items.
        ''' </summary>
        Private Sub LoadSubrights()
            If IsRootRightSelected AndAlso _rights IsNot Nothing Then
                Dim rights As IEnumerable(Of SelectableSubright) = Nothing
                ' The employee test runs first and takes the first eight characters, so the
                ' selection must be at least that long. For "EmployeeAbsences", the first eight
                ' are "Employee" and "Absences" is passed on.
                If _selectedRootRight.Substring(0, EmployeeRightPrefix.Length) = EmployeeRightPrefix Then
                    rights = SubrightCommands.GetSubrights(_rights.EmployeeRights, _selectedRootRight.Substring(EmployeeRightPrefix.Length, _selectedRootRight.Length - EmployeeRightPrefix.Length))
                ElseIf _selectedRootRight.Substring(0, LeaderRightPrefix.Length) = LeaderRightPrefix Then
                    ' For "LeaderChat", the first eight characters are "LeaderCh", which fails the
                    ' employee test. The first six are "Leader", and "Chat" is passed on.
                    rights = SubrightCommands.GetSubrights(_rights.LeaderRights, _selectedRootRight.Substring(LeaderRightPrefix.Length, _selectedRootRight.Length - LeaderRightPrefix.Length))
                End If
                ' If neither prefix matches, rights stays Nothing and the list becomes empty.
                ' Assigning through the property keeps the handlers in step with the items.
                Subrights = New ObservableCollection(Of SelectableSubright)(If(rights, New SelectableSubright() {}))
            End If
        End Sub

        ''' <summary>
        ''' Replacing the collection moves PropertyChanged handlers from the old items to the new
        ''' ones. Only items present at assignment get a handler; items added to the collection
        ''' later do not.
        ''' </summary>
        Public Property Subrights As ObservableCollection(Of SelectableSubright)
            Get
                Return _subrights
            End Get
            Set
                If Not Equals(_subrights, Value) Then
                    ' Detaching first means items from a previous root or record can no longer
                    ' mark the current record as changed.
                    RemoveSubrightHandlers(_subrights)
                    _subrights = Value
                    AddSubrightHandlers(_subrights)
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private Sub AddSubrightHandlers(rights As IEnumerable(Of SelectableSubright))
            For Each right As SelectableSubright In rights
                AddHandler right.PropertyChanged, AddressOf SubrightPropertyChanged
            Next
        End Sub

        Private Sub RemoveSubrightHandlers(rights As IEnumerable(Of SelectableSubright))
            For Each right As SelectableSubright In rights
                RemoveHandler right.PropertyChanged, AddressOf SubrightPropertyChanged
            Next
        End Sub

        ''' <summary>
        ''' A change on any subright item is reported under the name "SubrightPropertyChanged" and
        ''' marks the record through OnRightsChanged. A Nothing second argument is ignored.
        ''' </summary>
        Private Sub SubrightPropertyChanged(sender As Object, right As SelectableSubright)
            If right IsNot Nothing Then
                OnRightsChanged(NameOf(SubrightPropertyChanged))
            End If
        End Sub

        ''' <summary>
        ''' Resets the role's TeamOnline rights to the defaults. It either creates and registers a
        ''' new record, or overwrites the existing record's JSON and marks it changed. Either way,
        ''' the working object ends up holding the defaults.
        ''' </summary>
        Friend Sub CreateNewRights(roleId As Guid)
            If _rightsObject Is Nothing Then
                Dim newRights As New EmploymentRight With {
                    .Id = Guid.NewGuid,
                    .RoleId = roleId,
                    .Type = HumanResourcesEnums.MitarbeiterrechteTypen.TeamOnline,
                    .Value = Newtonsoft.Json.JsonConvert.SerializeObject(GetDefaultRights)
                }
                ' The new record is registered before it is assigned. The RightsObject setter then
                ' parses the same default JSON back into a fresh working object.
                _repository.EmploymentRights.Add(newRights)
                Me.RightsObject = newRights
            Else
                ' The existing record keeps its identity. Only its Value is rewritten with freshly
                ' built defaults.
                Dim newRights = GetDefaultRights()
                RightsObject.Value = Newtonsoft.Json.JsonConvert.SerializeObject(newRights)
                _repository.EmploymentRights.MarkAsChanged(_rightsObject)
                ' The RightsObject setter does not run here, because the record is unchanged.
                ' HasData is raised by hand since Value may have been blank before.
                OnPropertyChanged(NameOf(HasData))
                ' This is the same instance that was just serialized, so later flag edits change
                ' it until SaveRights writes it back.
                Me.TeamOnlineRights = newRights
            End If
        End Sub

        ''' <summary>
        ''' The defaults turn on employee pages and eight employee flags, and turn off leader pages
        ''' and four leader flags. Any flag not named keeps the value a new rights object starts
        ''' with.
        ''' </summary>
        Private Shared Function GetDefaultRights() As TeamOnlineRights
            Return New TeamOnlineRights With {
                .AllowEmployeePages = True,
                .AllowLeaderPages = False,
                .EmployeeRights = New TeamOnlineEmployeeRights With {
                    .AllowEvents = True,
                    .AllowMeetings = True,
                    .AllowNotes = True,
                    .AllowPlans = True,
                    .AllowStartpage = True,
                    .AllowTasks = True,
                    .AllowWishes = True,
                    .AllowWorktimes = True
                },
                .LeaderRights = New TeamOnlineLeaderRights With {
                    .AllowAbsences = False,
                    .AllowEmployeeList = False,
                    .AllowPresences = False,
                    .AllowStartpage = False
                }
            }
        End Function

        ''' <summary>
        ''' Writes the working object back into the record's Value as JSON. Flag edits only mark the
        ''' record, so they are not in its text until this runs. Without a record, nothing is
        ''' written.
        ''' </summary>
        Public Sub SaveRights()
            If _rightsObject IsNot Nothing Then
                _rightsObject.Value = Newtonsoft.Json.JsonConvert.SerializeObject(_rights)
            End If
        End Sub

        ''' <summary>
        ''' Raises a notice under the caller's name, which is filled in by CallerMemberName or given
        ''' explicitly. It then marks the record as changed in the unit of work and sets HasChanges.
        ''' </summary>
        Private Sub OnRightsChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            OnPropertyChanged(propertyName)
            ' Edits without a rights object are not tracked. Only a real rights object marks the
            ' repository, and this also keeps MarkAsChanged from being called with Nothing when no
            ' RightsObject is set.
            If _rightsObject IsNot Nothing Then
                _repository.EmploymentRights.MarkAsChanged(_rightsObject)
                Me.HasChanges = True
            End If
        End Sub

    End Class
End Namespace
