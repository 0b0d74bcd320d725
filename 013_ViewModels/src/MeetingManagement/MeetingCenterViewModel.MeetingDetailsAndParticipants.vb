' Exposes the selected meeting's fields and its participant list to the view, and writes every
' edit straight into the current meeting or participant model. Most setters do nothing when no
' meeting (or participant) is loaded or when the value has not changed. A real change goes through
' OnMeetingChanged or the private OnParticipantChanged, which mark the model in the repository,
' raise the property's notification, set HasChanges and call OnSaveChanges. Replacing Participants
' starts a chain: it selects the first participant, rebuilds the employee subset, the service-trip
' filter and the protocol writers. Selecting a participant then sets the protocol writer, reloads
' protocols and tasks, and raises ParticipantChanged for listeners.
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports ViewModels.Common

Namespace MeetingManagement
    Partial Public Class MeetingCenterViewModel
        Inherits AutoSaveViewModelBase
        Implements MeetingAlternativesViewModel.IAlternativesMessages

        Public Property MeetingFilesSuffix As String
            Get
                Return _meeting?.FilesSuffix
            End Get
            Set(ByVal value As String)
                ' The incoming text first passes through GetCuttedString with a limit of 15. The
                ' equality check and the stored value both use that result, so a value that comes
                ' out equal to the current one causes no save.
                value = GetCuttedString(value, 15)
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.FilesSuffix, value) Then
                    _meeting.FilesSuffix = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property MeetingGroupName As String
            Get
                Return _meeting?.GroupName
            End Get
        End Property
        Public Property MeetingDepartment As Guid
            Get
                ' With no meeting loaded, this reports Guid.Empty instead of failing on the null
                ' meeting.
                Return If(_meeting?.DepartmentUID, Guid.Empty)
            End Get
            Set(value As Guid)
                If _meeting IsNot Nothing AndAlso _meeting.DepartmentUID <> value Then
                    _meeting.DepartmentUID = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property MeetingState As Guid
            Get
                Return If(_meeting?.StateUID, Guid.Empty)
            End Get
            Set(value As Guid)
                ' The model stores the state as a nullable Guid, so the bound Guid is converted
                ' before it is compared.
                Dim nullableState As Guid? = GetNullableGuid(value)

                If _meeting IsNot Nothing AndAlso IsDifferent(_meeting.StateUID, nullableState) Then
                    _meeting.StateUID = nullableState
                    ' The lookup matches on the plain Guid value, not on the converted nullable
                    ' one. If no state matches, the icon, short name and internal value copied
                    ' below all become Nothing.
                    Dim state = MeetingList.States?.FirstOrDefault(Function(s) s.SelectableObject.StateUID = value)

                    ' _selectedMeeting is the list entry for this meeting, and these three lines
                    ' keep its state display in step with the edited model.
                    _selectedMeeting.StateIcon = state?.SelectableObject?.Icon
                    _selectedMeeting.StateShortName = state?.SelectableObject?.ShortName
                    _selectedMeeting.StateInternal = state?.SelectableObject?.InternalValue
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property MeetingTitle As String
            Get
                Return _meeting?.Title
            End Get
            Set(ByVal value As String)
                value = GetCuttedString(value, 50)
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.Title, value) Then
                    _meeting.Title = value
                    ' The title is copied to _selectedMeeting as well, so the meeting list shows
                    ' the new title without a reload.
                    _selectedMeeting.Title = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property MeetingPrivacy As TerminPrivatStati
            Get
                ' With no meeting loaded, the enum falls back to 0. The same pattern is used by
                ' location, visibility and notification level below.
                Return If(_meeting?.Private, 0)
            End Get
            Set(value As TerminPrivatStati)
                If _meeting IsNot Nothing AndAlso _meeting.Private <> value Then
                    _meeting.Private = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingIsOpen As Boolean
            Get
                Return If(_meeting?.IsOpen, False)
            End Get
            Set(value As Boolean)
                If _meeting IsNot Nothing AndAlso _meeting.IsOpen <> value Then
                    _meeting.IsOpen = value
                    OnMeetingChanged()
                    ' ShowDateEditing is derived from MeetingIsOpen, so the view has to be told to
                    ' re-read it whenever the open flag flips.
                    OnPropertyChanged("ShowDateEditing")
                End If
            End Set
        End Property

        Public ReadOnly Property ShowDateEditing As Boolean
            Get
                Return Not MeetingIsOpen
            End Get
        End Property

        Public Property MeetingIsWholeDay As Boolean
            Get
                Return If(_meeting?.IsWholeDay, False)
            End Get
            Set(value As Boolean)
                If _meeting IsNot Nothing AndAlso _meeting.IsWholeDay <> value Then
                    _meeting.IsWholeDay = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingStart As Date
            Get
                ' With no meeting loaded, this reports the current time. MeetingEnd does the same.
                Return If(_meeting?.Begin, Date.Now)
            End Get
            Set(value As Date)
                If _meeting IsNot Nothing AndAlso _meeting.Begin <> value Then
                    _meeting.Begin = value

                    ' Keeps the end from falling before the start. Example: begin is moved to
                    ' 14:00 while end is 13:00, so MeetingEnd becomes 16:00. That nested setter
                    ' finds end not before begin and does not recurse. It raises its own change
                    ' and save, and then this setter saves again.
                    If _meeting.End < _meeting.Begin Then
                        MeetingEnd = _meeting.Begin.AddHours(2)
                    End If
                    ' Only the start updates the list entry's Day. An end change that pulls the
                    ' start back also updates Day, through the nested MeetingStart call.
                    _selectedMeeting.Day = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property MeetingEnd As Date
            Get
                Return If(_meeting?.End, Date.Now)
            End Get
            Set(value As Date)
                If _meeting IsNot Nothing AndAlso _meeting.End <> value Then
                    _meeting.End = value

                    ' This mirrors MeetingStart. Example: end is set to 09:00 while begin is
                    ' 10:00, so MeetingStart becomes 07:00. The nested setter sees end after begin
                    ' and stops there.
                    If _meeting.End < _meeting.Begin Then
                        MeetingStart = _meeting.End.AddHours(-2)
                    End If
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property MeetingLocation As TerminLocations
            Get
                Return If(_meeting?.Location, 0)
            End Get
            Set(value As TerminLocations)
                If _meeting IsNot Nothing AndAlso _meeting.Location <> value Then
                    _meeting.Location = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingReminder As Date?
            Get
                Return _meeting?.ReminderAt
            End Get
            Set(value As Date?)
                ' The reminder is nullable on both sides, so IsDifferent is used instead of the <>
                ' operator.
                If _meeting IsNot Nothing AndAlso IsDifferent(_meeting.ReminderAt, value) Then
                    _meeting.ReminderAt = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingPostCode As String
            Get
                Return _meeting?.PostCode
            End Get
            Set(value As String)
                ' The post code goes through GetCuttedString with a limit of 5 before comparison,
                ' just as street and city use 50 and the room uses 255.
                value = GetCuttedString(value, 5)
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.PostCode, value) Then
                    _meeting.PostCode = value
                    OnMeetingChanged()
                    ' The post code, street and city all feed CanDisplayLocation, so each of them
                    ' raises that name after a change.
                    OnPropertyChanged("CanDisplayLocation")
                End If
            End Set
        End Property

        Public Property MeetingStreet As String
            Get
                Return _meeting?.Street
            End Get
            Set(value As String)
                value = GetCuttedString(value, 50)
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.Street, value) Then
                    _meeting.Street = value
                    OnMeetingChanged()
                    OnPropertyChanged("CanDisplayLocation")
                End If
            End Set
        End Property

        Public Property MeetingCity As String
            Get
                Return _meeting?.City
            End Get
            Set(value As String)
                value = GetCuttedString(value, 50)
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.City, value) Then
                    _meeting.City = value
                    OnMeetingChanged()
                    OnPropertyChanged("CanDisplayLocation")
                End If
            End Set
        End Property

        Public Property MeetingRoom As String
            Get
                Return _meeting?.Room
            End Get
            Set(value As String)
                value = GetCuttedString(value, 255)
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.Room, value) Then
                    _meeting.Room = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property MeetingText As String
            Get
                Return _meeting?.Text
            End Get
            Set(value As String)
                ' Unlike the other text fields, the meeting text is stored as given, without being
                ' passed through GetCuttedString.
                If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.Text, value) Then
                    _meeting.Text = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingVisibility As Sichtbarkeitslevel
            Get
                Return If(_meeting?.VisibilityLevel, 0)
            End Get
            Set(value As Sichtbarkeitslevel)
                If _meeting IsNot Nothing AndAlso _meeting.VisibilityLevel <> value Then
                    _meeting.VisibilityLevel = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingNotificationLevel As NotificationLevel
            Get
                Return If(_meeting?.ReminderLevel, 0)
            End Get
            Set(value As NotificationLevel)
                If _meeting IsNot Nothing AndAlso _meeting.ReminderLevel <> value Then
                    _meeting.ReminderLevel = value
                    OnMeetingChanged()
                End If
            End Set
        End Property
        Public Property MeetingIsTemplate As Boolean
            Get
                ' This comparison is on a nullable value, so with no meeting loaded it gives
                ' Nothing rather than True, and the If returns False.
                Return If(_meeting?.IsTemplate = TerminIstVorlage.IstVorlage, True, False)
            End Get
            Set(value As Boolean)
                ' This setter has no equality check. Any assignment while a meeting is loaded sets
                ' the flag, marks the meeting changed and triggers a save.
                If _meeting IsNot Nothing Then
                    If value Then
                        _meeting.IsTemplate = TerminIstVorlage.IstVorlage
                    Else
                        _meeting.IsTemplate = TerminIstVorlage.IstKeineVorlage
                    End If

                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property HasCustomer As Boolean
            Get
                Return _meeting?.CustomerUID IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property MeetingCustomerName As String
            Get
                ' When no customer UID is set, a fixed placeholder text is returned, and any
                ' stored name is not shown. The address, project and default context names below
                ' follow the same rule.
                Return If(_meeting Is Nothing OrElse _meeting.CustomerUID Is Nothing, "Nicht zugewiesen", _meeting.CustomerName)
            End Get
        End Property

        Public ReadOnly Property MeetingCustomerAddressName As String
            Get
                Return If(_meeting Is Nothing OrElse _meeting.CustomerAddressUID Is Nothing, "Nicht zugewiesen", _meeting.CustomerAddressName)
            End Get
        End Property
        Public ReadOnly Property MeetingCustomerProjectName As String
            Get
                Return If(_meeting Is Nothing OrElse _meeting.CustomerProjectUID Is Nothing, "Nicht zugewiesen", _meeting.CustomerProjectName)
            End Get
        End Property

        Public ReadOnly Property MeetingDefaultContextName As String
            Get
                Return If(_meeting Is Nothing OrElse _meeting.DefaultTaskContextUID Is Nothing, "Nicht zugewiesen", _meeting.DefaultTaskContextName)
            End Get
        End Property

        Public ReadOnly Property MeetingDefaultProjectName As String
            Get
                ' There are two placeholders. One is used when no default project UID is set. The
                ' other is used when a UID is set but its name is blank or whitespace.
                Return If(_meeting Is Nothing OrElse _meeting.DefaultTaskProjectUID Is Nothing, "Nicht zugewiesen", If(String.IsNullOrWhiteSpace(_meeting.DefaultTaskProjectName), "Ordnername nicht zugewiesen", _meeting.DefaultTaskProjectName))
            End Get
        End Property

        Public ReadOnly Property MeetingDefaultParentTask As String
            Get
                Return If(Not String.IsNullOrWhiteSpace(_meeting?.DefaultParentTaskName), _meeting?.DefaultParentTaskName, "Keine Oberaufgabe zugewiesen")
            End Get
        End Property

        Public ReadOnly Property MeetingSprint As String
            Get
                ' The sprint placeholder comes from the localization service instead of a fixed
                ' text. It is Nothing when the services or localization are not available.
                Return If(_meeting IsNot Nothing AndAlso _meeting.SprintUID IsNot Nothing, _meeting.SprintName, _services?.GetLocalizationService()?.NotAssigned)
            End Get
        End Property

        Public ReadOnly Property IsMeetingSelected As Boolean
            Get
                Return _meeting IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanDeleteMeeting As Boolean
            Get
                ' Only the meeting's creator may delete it. Without an environment provider, the
                ' creator is compared against Guid.Empty.
                Return _meeting IsNot Nothing AndAlso _meeting.CreatorUID = If(_services?.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty)
            End Get
        End Property

#Region "IMeetingMessages"


        ''' <summary>
        ''' CallerMemberName gives the calling property's name. Setting MeetingTitle therefore
        ''' raises "MeetingTitle" without each setter naming itself. The repository mark comes
        ''' before the save, so OnSaveChanges sees the meeting as changed.
        ''' </summary>
        Private Sub OnMeetingChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            _repository.Meetings.MarkAsChanged(_meeting)

            OnPropertyChanged(propertyName)
            HasChanges = True
            OnSaveChanges()
        End Sub
#End Region

#Region "ITasksMessages"

        Public Property SelectOnlyTasksOfSelectedParticipant As Boolean
            Get
                Return _selectOnlyTasksOfSelectedParticipant
            End Get
            Set(value As Boolean)
                ' Setting the same value again returns early, which avoids a needless task reload.
                If _selectOnlyTasksOfSelectedParticipant = value Then Return
                _selectOnlyTasksOfSelectedParticipant = value
                OnPropertyChanged("SelectOnlyTasksOfSelectedParticipant")
                ' Changing the filter reloads the task list for the current participant selection.
                TrySetParticipantTasks()
            End Set
        End Property

#End Region

#Region "IParticipantsMessages"
        Public Property ParticipantStates As List(Of Models.Common.NameValuePair(Of TerminTeilnahmeStatus))
            Get
                Return _participantStates
            End Get
            Private Set(value As List(Of Models.Common.NameValuePair(Of TerminTeilnahmeStatus)))
                ' Object.Equals on lists compares references here, so assigning a new list always
                ' notifies, even when its contents are equal.
                If Not Object.Equals(_participantStates, value) Then
                    _participantStates = value
                    OnPropertyChanged("ParticipantStates")
                End If
            End Set
        End Property
        Public Property Participants As Models.Common.Collections.ObservableCollection(Of Models.MeetingManagement.Participant)
            Get
                Return _participants
            End Get
            Private Set(value As Models.Common.Collections.ObservableCollection(Of Models.MeetingManagement.Participant))
                If Not Object.Equals(_participants, value) Then
                    _participants = value
                    OnPropertyChanged("Participants")
                    ' Selecting the first participant runs the whole SelectedParticipant chain:
                    ' protocol writer, protocol reload, ParticipantChanged and task reload. A null
                    ' or empty collection clears the selection.
                    SelectedParticipant = If(value Is Nothing, Nothing, value.FirstOrDefault)
                    SetEmploymentParticipants()
                    ' Only participants of type Employee feed the service-trip filter, and a null
                    ' collection gives an empty filter. The Where/Select query is deferred, so it
                    ' is evaluated when the filter is enumerated, not here.
                    ServiceTripViewModel.PredefinedParticipantSelectionFilter = If(value, Enumerable.Empty(Of Models.MeetingManagement.Participant)()).Where(Function(s) s.Type = Models.MeetingManagement.ParticipantType.Employee).Select(Function(s) s.TypeItemUID)
                    SetProtocolWritersFromParticipants()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Builds one ProtocolWriter per participant, in collection order, and hands the protocols
        ''' view a fresh list. With no participants, that list is empty.
        ''' </summary>
        Private Sub SetProtocolWritersFromParticipants()
            Dim writers As New List(Of ProtocolWriter)
            If _participants IsNot Nothing Then
                For Each participant In _participants
                    writers.Add(New ProtocolWriter(participant))
                Next
            End If
            ProtocolsViewModel.Writers = writers
        End Sub
        Public Property EmploymentParticipants As IEnumerable(Of Models.MeetingManagement.Participant)
            Get
                Return _employmentParticipants
            End Get
            Set(value As IEnumerable(Of Models.MeetingManagement.Participant))
                ' SetEmploymentParticipants always passes a new list from ToList, so this
                ' reference check lets every participant refresh through.
                If Not Object.Equals(_employmentParticipants, value) Then
                    ' HasChanges is saved here and restored after ParticipantsChanged has been
                    ' raised. Listeners reacting to a refreshed list therefore cannot leave the
                    ' view model flagged as edited.
                    Dim previousHasChanges = HasChanges
                    _employmentParticipants = value
                    OnPropertyChanged("EmploymentParticipants")
                    OnParticipantsChanged(value)
                    HasChanges = previousHasChanges
                End If
            End Set
        End Property
        Public Property SelectedParticipant As Models.MeetingManagement.Participant
            Get
                Return _selectedParticipant
            End Get
            Set(value As Models.MeetingManagement.Participant)
                If Not Object.Equals(_selectedParticipant, value) Then
                    _selectedParticipant = value

                    ' Every participant-detail property reads from _selectedParticipant, so all of
                    ' them are re-announced on a change of selection.
                    OnPropertyChanged("SelectedParticipant")
                    OnPropertyChanged("ParticipantFunction")
                    OnPropertyChanged("ParticipantName")
                    OnPropertyChanged("ParticipantParticipationType")
                    OnPropertyChanged("ParticipantSortId")
                    OnPropertyChanged("ParticipantState")
                    OnPropertyChanged("ParticipantImage")
                    OnPropertyChanged("CanWriteParticipantFeed")
                    OnPropertyChanged("IsParticipantSelected")

                    ' With nothing selected, the protocol writer is reset to the nA type with no
                    ' item. Otherwise the participant's type is mapped to a writer type, and its
                    ' item UID identifies the writer.
                    If value Is Nothing Then
                        ProtocolsViewModel.SetNewProtocolWriter(ProtokollVerfasserTypen.nA, Nothing)
                    Else
                        ProtocolsViewModel.SetNewProtocolWriter(GetProtocolWriterTyp(value.Type), value.TypeItemUID)
                    End If

                    ' The writer is set before protocols are reloaded, so the reload uses the new
                    ' participant.
                    TryLoadProtocols()

                    OnParticipantChanged(value)

                    ' Task loading errors are passed to the exception handler with a localized
                    ' message instead of being thrown out of the property setter.
                    Try
                        TrySetParticipantTasks()
                    Catch ex As Exception
                        _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingTaskData, ex, "SelectedParticipant")
                    End Try
                End If
            End Set
        End Property
        Public Event ParticipantChanged As MeetingAlternativeVotingsViewModel.IParticipantMessages.ParticipantChangedEventHandler Implements MeetingAlternativeVotingsViewModel.IParticipantMessages.ParticipantChanged
        ''' <summary>
        ''' This public overload takes a participant and only raises the event. A call with no
        ''' arguments resolves to the private overload, which takes an optional property name.
        ''' </summary>
        Public Sub OnParticipantChanged(participant As Models.MeetingManagement.Participant)
            RaiseEvent ParticipantChanged(participant)
        End Sub
        Public Event ParticipantsChanged As MeetingAlternativeVotingsViewModel.IParticipantMessages.ParticipantsChangedEventHandler Implements MeetingAlternativeVotingsViewModel.IParticipantMessages.ParticipantsChanged
        ''' <summary>
        ''' Raised from EmploymentParticipants with the employee subset, not with the full
        ''' participant list.
        ''' </summary>
        Public Sub OnParticipantsChanged(particpants As IEnumerable(Of Models.MeetingManagement.Participant))
            RaiseEvent ParticipantsChanged(particpants)
        End Sub

        ''' <summary>
        ''' Maps the participant kinds Employment, Employee and RegisterContact to their protocol
        ''' writer types. Any other kind falls back to nA.
        ''' </summary>
        Private Function GetProtocolWriterTyp(typ As Models.MeetingManagement.ParticipantType) As ProtokollVerfasserTypen
            Select Case typ
                Case Models.MeetingManagement.ParticipantType.Employment
                    Return ProtokollVerfasserTypen.Bediensteter
                Case Models.MeetingManagement.ParticipantType.Employee
                    Return ProtokollVerfasserTypen.Mitarbeiter
                Case Models.MeetingManagement.ParticipantType.RegisterContact
                    Return ProtokollVerfasserTypen.Kontakt
                Case Else
                    Return ProtokollVerfasserTypen.nA
            End Select
        End Function


        Public Property ParticipantFunction As String
            Get
                Return _selectedParticipant?.Function
            End Get
            Set(ByVal value As String)
                If _selectedParticipant IsNot Nothing AndAlso Not String.Equals(_selectedParticipant.Function, value) Then
                    _selectedParticipant.Function = value
                    OnParticipantChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property ParticipantName As String
            Get
                Return _selectedParticipant?.TypeItemName
            End Get
        End Property
        Public ReadOnly Property ParticipantImage As Byte()
            Get
                Return _selectedParticipant?.TypeItemFoto
            End Get
        End Property
        Public Property ParticipantParticipationType As TeilnehmerTypen
            Get
                Return If(_selectedParticipant?.ParticipationType, 0)
            End Get
            Set(ByVal value As TeilnehmerTypen)
                If _selectedParticipant IsNot Nothing AndAlso _selectedParticipant.ParticipationType <> value Then
                    _selectedParticipant.ParticipationType = value
                    OnParticipantChanged()
                    ' After a participation type change, the meeting must still have a leader. If
                    ' none is left, one is assigned again.
                    CheckMeetingHasLeader()
                End If
            End Set
        End Property

        Public ReadOnly Property CanWriteParticipantFeed As Boolean
            Get
                ' A feed can be written only for participants of type Employee.
                ' IsParticipantSelected comes first, so the type is never read from a null
                ' participant.
                Return IsParticipantSelected AndAlso _selectedParticipant.Type = Models.MeetingManagement.ParticipantType.Employee
            End Get
        End Property

        Private Sub CheckMeetingHasLeader()
            ' This check runs on every participation type change. It counts how many participants
            ' currently have the Leiter type.
            If _participants.Where(Function(s) s.ParticipationType = TeilnehmerTypen.Leiter).Count = 0 Then
                ' The user is first shown a localized error saying there is no leader, and then a
                ' default leader is assigned.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorHasNoLeader(True))
                SetDefaultLeader()
            End If
        End Sub

        ''' <summary>
        ''' The current user's participant is preferred as leader. Without one, the first
        ''' participant in the collection gets the role, and with an empty collection nobody does.
        ''' Example: with two participants, if the only Leiter is changed to something else, the
        ''' user's participant becomes Leiter again.
        ''' </summary>
        Private Sub SetDefaultLeader()
            If _userParticipant IsNot Nothing Then
                _userParticipant.ParticipationType = TeilnehmerTypen.Leiter
                _repository.Participants.MarkAsChanged(_userParticipant)
            Else
                Dim otherParticipant = _participants.FirstOrDefault()
                If otherParticipant IsNot Nothing Then
                    otherParticipant.ParticipationType = TeilnehmerTypen.Leiter
                    _repository.Participants.MarkAsChanged(otherParticipant)
                End If
            End If

            ' Only the repository mark is done here, not HasChanges. UserCanEditMeeting is raised
            ' because leadership can affect who may edit the meeting.
            OnSaveChanges()
            OnPropertyChanged("UserCanEditMeeting")
        End Sub

        Public Property ParticipantSortId As Integer
            Get
                Return If(_selectedParticipant?.SortId, 0)
            End Get
            Set(ByVal value As Integer)
                If _selectedParticipant IsNot Nothing AndAlso _selectedParticipant.SortId <> value Then
                    _selectedParticipant.SortId = value
                    OnParticipantChanged()
                End If
            End Set
        End Property
        Public Property ParticipantState As TerminTeilnahmeStatus
            Get
                Return If(_selectedParticipant?.State, 0)
            End Get
            Set(ByVal value As TerminTeilnahmeStatus)
                If _selectedParticipant IsNot Nothing AndAlso _selectedParticipant.State <> value Then
                    _selectedParticipant.State = value
                    OnParticipantChanged()
                End If
            End Set
        End Property
        Public ReadOnly Property IsParticipantSelected As Boolean
            Get
                Return _selectedParticipant IsNot Nothing
            End Get
        End Property

        Private Sub OnParticipantChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            ' This counterpart of OnMeetingChanged always marks the selected participant. Callers
            ' check that it is not Nothing before calling.
            _repository.Participants.MarkAsChanged(_selectedParticipant)
            OnPropertyChanged(propertyName)
            HasChanges = True
            OnSaveChanges()
        End Sub

        Private Sub SetEmploymentParticipants()
            If _participants Is Nothing Then
                ' With no participants, an empty list is assigned instead of Nothing, so listeners
                ' of ParticipantsChanged always get a sequence.
                EmploymentParticipants = New List(Of Models.MeetingManagement.Participant)
            Else
                ' ToList takes a snapshot of the Employee participants. Later changes to the
                ' collection do not show up until SetEmploymentParticipants runs again.
                EmploymentParticipants = _participants.Where(Function(x) x.Type = Models.MeetingManagement.ParticipantType.Employee).ToList
            End If
        End Sub

        Public Property CanAddParticipants As Boolean
            Get
                Return _canAddParticipants
            End Get
            Private Set(value As Boolean)
                ' The setter is private, so only this view model decides whether participants can
                ' be added. Notification happens only on an actual change.
                If value <> _canAddParticipants Then
                    _canAddParticipants = value
                    OnPropertyChanged("CanAddParticipants")
                End If
            End Set
        End Property
#End Region

    End Class
End Namespace
