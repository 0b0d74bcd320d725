' This part of the meeting view model supplies the lookup lists for editing a meeting and holds
' the selected meeting, exposing its fields as bindable properties. Choosing a list item in
' SelectedMeeting triggers loading of its data. Assigning Meeting re-announces every dependent
' property, updates the service trip's customer, raises SelectedMeetingChanged and refilters
' businesses and departments. Edits cascade: company narrows the businesses and resets the
' factory, and factory narrows the departments and resets the department. The list setters restore
' the current selection and the HasChanges flag, so swapping a list does not count as an edit.
Imports HumanResourcesEnums
Imports ViewModels.Base
Imports ViewModels.Common
Imports Models.Assignment
Imports Models.Common
Imports Models.MeetingManagement
Imports ViewModels.Services
Imports ViewModels.Shared

Namespace MeetingManagement
Partial Public Class MeetingCenterViewModel
    Inherits AutoSaveViewModelBase
    Implements MeetingAlternativesViewModel.IAlternativesMessages

#Region "ListData"

    ''' <summary>
    ''' Builds the name/value lists for each enum, taking display names from the service and passing
    ''' each entry's integer value as the second argument. For protocol link types only Terminal and
    ''' ServiceTask are offered. The fields are written directly, not through the Privacies or
    ''' Visibilities setters, so no PropertyChanged is raised here. The Types list is not built
    ''' here.
    ''' </summary>
    Private Sub LoadEnums(enumNamesService As IEnumNamesService)
        _locations = NameValuePair(Of TerminLocations).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _notifyLevels = NameValuePair(Of NotificationLevel).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _participantTypes = NameValuePair(Of TeilnehmerTypen).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _privacies = NameValuePair(Of TerminPrivatStati).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _visibilities = NameValuePair(Of Sichtbarkeitslevel).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _participantStates = NameValuePair(Of TerminTeilnahmeStatus).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _votingTypes = NameValuePair(Of TerminAlternativeVoting).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _alternativeStates = NameValuePair(Of TerminAlternativenStatus).CreateList(AddressOf enumNamesService.GetName, Function(x) CInt(x.Value))
        _protocolLinkTyps = NameValuePair(Of ProtokollLinkTypen).CreateList(AddressOf enumNamesService.GetName, New ProtokollLinkTypen() {ProtokollLinkTypen.Terminal, ProtokollLinkTypen.ServiceTask})
    End Sub

#Region "Headers"

#Region "Listdata"

#Region "Collections"

    ''' <summary>
    ''' Saves the current company and HasChanges, replaces the list, then writes both back.
    ''' Listeners can react to the new list in between, so reassigning the saved UID re-applies the
    ''' selection, and restoring HasChanges undoes any change flag set along the way.
    ''' MeetingCompany's setter only acts when the value differs, so this step does nothing when the
    ''' meeting still holds that UID.
    ''' </summary>
    Public Property Companies As IEnumerable(Of Company)
        Get
            Return _companies
        End Get
        Set(value As IEnumerable(Of Company))
            If Not Object.Equals(_companies, value) Then
                Dim companyUID As Guid = MeetingCompany
                Dim changes As Boolean = HasChanges
                _companies = value
                OnPropertyChanged("Companies")
                MeetingCompany = companyUID
                HasChanges = changes
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gibt die auswählbaren Abteilungen anhand der gewählten Firma und Fabrik als Liste zurück.<para/>
    ''' 1) Fabrikabhängige Abteilungen (also alle, die keiner Filiale oder alle Filialen zugeordnet sind)<para/>
    ''' 2) Firmen- und fabrikeindeutige Abteilungen (also Abteilungen, die fabrik- oder firmenunabhängig sind und nur für bestimmte Firmen gelten)
    ''' </summary> 
    Public Property Departments As List(Of Department)
        Get
            Return _departments
        End Get
        Private Set(value As List(Of Department))
            ' Uses the same save and restore pattern as Companies, but keeps MeetingDepartment. It
            ' is refilled by SetDepartments.
            If Not Object.Equals(_departments, value) Then
                Dim departmentUID As Guid = MeetingDepartment
                Dim changes As Boolean = HasChanges
                _departments = value
                OnPropertyChanged("Departments")
                MeetingDepartment = departmentUID
                HasChanges = changes
            End If
        End Set
    End Property

    Public Property Businesses As List(Of Business)
        Get
            Return _businesses
        End Get
        Private Set(value As List(Of Business))
            ' Uses the same save and restore pattern as Companies, but keeps MeetingFactory. It is
            ' refilled by SetBusinesses.
            If Not Object.Equals(_businesses, value) Then
                Dim businessUID As Guid = MeetingFactory
                Dim changes As Boolean = HasChanges
                _businesses = value
                OnPropertyChanged("Businesses")
                MeetingFactory = businessUID
                HasChanges = changes
            End If
        End Set
    End Property

#End Region

#Region "Enums"

    ''' <summary>
    ''' Returns the list built in LoadEnums. As with the other read-only enum lists, no change is
    ''' announced when it is filled.
    ''' </summary>
    Public ReadOnly Property Locations As IEnumerable(Of NameValuePair(Of TerminLocations))
        Get
            Return _locations
        End Get
    End Property

    Public ReadOnly Property NotifyLevels As IEnumerable(Of NameValuePair(Of NotificationLevel))
        Get
            Return _notifyLevels
        End Get
    End Property

    Public ReadOnly Property ParticipantTypes As IEnumerable(Of NameValuePair(Of TeilnehmerTypen))
        Get
            Return _participantTypes
        End Get
    End Property

    Public ReadOnly Property AlternativeStates As IEnumerable(Of NameValuePair(Of TerminAlternativenStatus))
        Get
            Return _alternativeStates
        End Get
    End Property

    Public Property Privacies As List(Of NameValuePair(Of TerminPrivatStati))
        Get
            Return _privacies
        End Get
        Private Set(value As List(Of NameValuePair(Of TerminPrivatStati)))
            If Not Object.Equals(_privacies, value) Then
                _privacies = value
                OnPropertyChanged("Privacies")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Keeps MeetingType across a list replacement. Unlike the company, business and department
    ''' lists, it does not restore HasChanges.
    ''' </summary>
    Public Property Types As List(Of NameValuePair(Of TerminArten))
        Get
            Return _types
        End Get
        Private Set(value As List(Of NameValuePair(Of TerminArten)))
            If Not Object.Equals(_types, value) Then
                Dim terminType As TerminArten = MeetingType
                _types = value
                OnPropertyChanged("Types")
                MeetingType = terminType
            End If
        End Set
    End Property

    Public Property Visibilities As List(Of NameValuePair(Of Sichtbarkeitslevel))
        Get
            Return _visibilities
        End Get
        Private Set(value As List(Of NameValuePair(Of Sichtbarkeitslevel)))
            If Not Object.Equals(_visibilities, value) Then
                _visibilities = value
                OnPropertyChanged("Visibilities")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other enum lists, this setter is public, so callers may replace the voting
    ''' options.
    ''' </summary>
    Public Property VotingTypes As IEnumerable(Of NameValuePair(Of TerminAlternativeVoting))
        Get
            Return _votingTypes
        End Get
        Set(value As IEnumerable(Of NameValuePair(Of TerminAlternativeVoting)))
            If Not Object.Equals(_votingTypes, value) Then
                _votingTypes = value
                OnPropertyChanged("VotingTypes")
            End If
        End Set
    End Property

#End Region

#End Region

#Region "AllTerms"

    ''' <summary>
    ''' Keeps businesses with no company (Guid.Empty) or with the meeting's company, and a null
    ''' source gives an empty list. Example: with company A, businesses X(Empty), Y(A) and Z(B)
    ''' become X and Y. With no meeting, MeetingCompany is Empty, so only company-less businesses
    ''' stay.
    ''' </summary>
    Private Sub SetBusinesses()
        Me.Businesses = (If(_allBusinesses, New Business() {}).Where(Function(x) x.CompanyUID = Guid.Empty OrElse x.CompanyUID = Me.MeetingCompany)).ToList()
    End Sub

    ''' <summary>
    ''' With no factory chosen, every department is offered. Otherwise it keeps departments whose
    ''' Businesses contain Guid.Empty (meaning all) or the chosen factory. Example: factory F;
    ''' D1{Empty}, D2{F}, D3{G} gives D1 and D2. A null source gives an empty list.
    ''' </summary>
    Private Sub SetDepartments()
        Me.Departments = (If(_allDepartments, New Department() {}).Where(Function(x) Me.MeetingFactory = Guid.Empty OrElse x.Businesses.Contains(Guid.Empty) OrElse x.Businesses.Contains(Me.MeetingFactory))).ToList()
    End Sub

#End Region

#Region "Members"

    Public ReadOnly Property IsUserParticipant As Boolean
        Get
            Return _userParticipant IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Besides its own change, this announces the flags derived from the participant and raises
    ''' UserParticipantChanged with the new value.
    ''' </summary>
    Public Property UserParticipant As Participant Implements MeetingAlternativeVotingsViewModel.IParticipantMessages.UserParticipant
        Get
            Return _userParticipant
        End Get
        Private Set(value As Participant)
            If Not Object.Equals(_userParticipant, value) Then
                _userParticipant = value
                OnPropertyChanged("UserParticipant")
                OnPropertyChanged("IsUserParticipant")
                OnPropertyChanged("UserCanEditMeeting")
                OnPropertyChanged("UserCanEditTop")
                OnUserParticipantChanged(value)
            End If
        End Set
    End Property

    Public Sub OnUserParticipantChanged(participant As Participant)
        RaiseEvent UserParticipantChanged(participant)
    End Sub

    ''' <summary>
    ''' True only when the user is a participant whose ParticipationType is in
    ''' _allowEditParticipationTyps.
    ''' </summary>
    Public ReadOnly Property UserCanEditMeeting As Boolean
        Get
            Return IsUserParticipant AndAlso _allowEditParticipationTyps.Contains(_userParticipant.ParticipationType)
        End Get
    End Property

    Public ReadOnly Property UserCanEditTop As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Unwraps the selectable wrappers in MeetingList.States into the underlying State objects. The
    ''' result is lazy, so it reflects the list at enumeration time.
    ''' </summary>
    Public ReadOnly Property MeetingStates() As IEnumerable(Of State)
        Get
            Return MeetingList.States.Select(Function(s) s.SelectableObject)
        End Get
    End Property

#End Region

#Region "Selected Members"

    ''' <summary>
    ''' Forwards the sender's chosen list item into SelectedMeeting, which triggers loading.
    ''' </summary>
    Private Sub HandleSelectedMeetingChanged(sender As Object, meeting As ListMeeting)
        Me.SelectedMeeting = meeting
    End Sub

    ''' <summary>
    ''' The field is assigned and announced before loading, so if loading throws, SelectedMeeting
    ''' still holds the new item. A non-null item calls TryLoadMeetingData with its UID and sets the
    ''' service trip's predefined creation day to the item's Day. A null item clears Meeting. Any
    ''' exception goes to the exception handler with the localized loading message. If services are
    ''' missing, the null-conditional calls do nothing.
    ''' </summary>
    Public Property SelectedMeeting As ListMeeting
        Get
            Return _selectedMeeting
        End Get
        Set(value As ListMeeting)
            If Not Object.Equals(_selectedMeeting, value) Then
                Try
                    _selectedMeeting = value
                    OnPropertyChanged("SelectedMeeting")
                    If value IsNot Nothing Then
                        TryLoadMeetingData(value.MeetingUID)
                        ServiceTripViewModel.PredefinedTripCreationDay = value.Day
                    Else
                        Me.Meeting = Nothing
                    End If
                Catch ex As Exception
                    _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMeetingData, ex, "SelectedMeeting")
                End Try
            End If
        End Set
    End Property

#End Region

#Region "Selected Meeting"

    ''' <summary>
    ''' Setting the meeting announces every property that reads _meeting. The order of the steps
    ''' after that matters: the multi-day flag, participant and feed availability, the service trip
    ''' customer, the SelectedMeetingChanged event, and finally the business and department lists
    ''' filtered for the new company and factory.
    ''' </summary>
    Private Property Meeting As Meeting
        Get
            Return _meeting
        End Get
        Set(value As Meeting)
            If Not Object.Equals(_meeting, value) Then
                _meeting = value

                OnPropertyChanged("Meeting")
                OnPropertyChanged("MeetingCategory")
                OnPropertyChanged("MeetingCategoryName")
                OnPropertyChanged("MeetingGroup")
                OnPropertyChanged("MeetingGroupName")
                OnPropertyChanged("MeetingType")

                OnPropertyChanged("MeetingCompany")
                OnPropertyChanged("MeetingDocumentsFolder")
                OnPropertyChanged("MeetingFactory")
                OnPropertyChanged("MeetingFilesPrefix")
                OnPropertyChanged("MeetingFilesSuffix")
                OnPropertyChanged("MeetingDepartment")

                OnPropertyChanged("MeetingState")
                OnPropertyChanged("MeetingTitle")
                OnPropertyChanged("MeetingPrivacy")
                OnPropertyChanged("MeetingIsWholeDay")
                OnPropertyChanged("MeetingStart")
                OnPropertyChanged("MeetingEnd")
                OnPropertyChanged("MeetingReminder")
                OnPropertyChanged("MeetingPostCode")
                OnPropertyChanged("MeetingStreet")
                OnPropertyChanged("MeetingCity")
                OnPropertyChanged("MeetingText")
                OnPropertyChanged("MeetingVisibility")
                OnPropertyChanged("CanDeleteMeeting")
                OnPropertyChanged("CanDisplayLocation")
                OnPropertyChanged("MeetingLocation")
                OnPropertyChanged("MeetingIsOpen")
                OnPropertyChanged("HasCustomer")
                OnPropertyChanged("MeetingNotificationLevel")
                OnPropertyChanged("MeetingCustomerAddressName")
                OnPropertyChanged("MeetingCustomerName")
                OnPropertyChanged("MeetingCustomerProjectName")
                OnPropertyChanged("MeetingDefaultContextName")
                OnPropertyChanged("MeetingDefaultProjectName")
                OnPropertyChanged("MeetingDefaultParentTask")
                OnPropertyChanged("MeetingSprint")
                OnPropertyChanged("IsMeetingSelected")
                OnPropertyChanged("MeetingIsTemplate")
                OnPropertyChanged("ShowDateEditing")

                ' Written to the field, not through MoreDayMeeting, so loading a meeting never
                ' triggers that setter's end-date adjustment. Example: begin on the 1st at 09:00
                ' and end on the 2nd at 10:00 gives True. With no meeting it is False.
                _moreDayMeeting = If(value IsNot Nothing, value.Begin.Date <> value.End.Date, False)

                OnPropertyChanged("MoreDayMeeting")
                Me.CanAddParticipants = (value IsNot Nothing)
                OnPropertyChanged("CanShowFeeds")

                ' GetValueOrDefault turns a missing customer or address into Guid.Empty. With no
                ' meeting, the trip's previous customer values are left in place.
                If value IsNot Nothing Then
                    ServiceTripViewModel.SelectedCustomerUID = _meeting.CustomerUID.GetValueOrDefault()
                    ServiceTripViewModel.SelectedCustomerAddressUID = _meeting.CustomerAddressUID.GetValueOrDefault()
                End If
                OnSelectedMeetingChanged(value)
                SetBusinesses()
                SetDepartments()
            End If
        End Set
    End Property

    Public Event SelectedMeetingChanged As MeetingAlternativesViewModel.IMeetingMessages.SelectedMeetingChangedEventHandler Implements MeetingAlternativesViewModel.IMeetingMessages.SelectedMeetingChanged

    Public Sub OnSelectedMeetingChanged(meeting As Meeting) Implements MeetingAlternativesViewModel.IMeetingMessages.OnSelectedMeetingChanged
        RaiseEvent SelectedMeetingChanged(meeting)
    End Sub

#End Region

#End Region

#Region "Properties"

#Region "Get-/Settable..."

    ''' <summary>
    ''' Ändern Zeiteingaben auf mehrtägige Termine?
    ''' </summary>
    Public Property MoreDayMeeting As Boolean
        Get
            Return _moreDayMeeting
        End Get
        Set(value As Boolean)
            ' Switching to False while a selected meeting spans several days moves MeetingEnd onto
            ' the start date and keeps the end's time. Example: start 3 Mar 09:00 and end 5 Mar
            ' 17:00 makes the end 3 Mar 17:00. Switching to True changes no dates.
            If Not Object.Equals(_moreDayMeeting, value) Then
                _moreDayMeeting = value
                If Not value Then
                    If IsMeetingSelected AndAlso MeetingStart.Date <> MeetingEnd.Date Then
                        ' Startdatum wieder auf Endateum kopieren
                        MeetingEnd = New DateTime(MeetingStart.Year, MeetingStart.Month, MeetingStart.Day, MeetingEnd.Hour, MeetingEnd.Minute, MeetingEnd.Second)
                    End If
                End If
                OnPropertyChanged("MoreDayMeeting")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter gives Guid.Empty when there is no meeting or no category. The setter stores
    ''' Guid.Empty as Nothing, meaning no category. It also copies the category's color and short
    ''' name onto the selected list item so the list shows the change, using color -1 when the
    ''' category is cleared or not found. It relies on _selectedMeeting being set whenever _meeting
    ''' is.
    ''' </summary>
    Public Property MeetingCategory As Guid
        Get
            Return If(_meeting?.CategoryUID, Guid.Empty)
        End Get
        Set(categoryUID As Guid)
            Dim uid As Guid? = If(categoryUID <> Guid.Empty, categoryUID, CType(Nothing, Guid?))
            If _meeting IsNot Nothing AndAlso IsDifferent(_meeting.CategoryUID, uid) Then
                _meeting.CategoryUID = uid
                Dim category = MeetingList.Categories?.FirstOrDefault(Function(c) c.SelectableObject.CategoryUID = categoryUID)
                _selectedMeeting.CategoryColor = If(category?.SelectableObject?.Color, -1)
                _selectedMeeting.CategoryShortName = category?.SelectableObject?.ShortName
                OnMeetingChanged("MeetingCategory")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as MeetingCategory, but for the group UID, color and short name.
    ''' </summary>
    Public Property MeetingGroup As Guid
        Get
            Return If(_meeting?.GroupUID, Guid.Empty)
        End Get
        Set(groupUID As Guid)
            Dim uid As Guid? = If(groupUID <> Guid.Empty, groupUID, CType(Nothing, Guid?))
            If _meeting IsNot Nothing AndAlso IsDifferent(_meeting.GroupUID, uid) Then
                _meeting.GroupUID = uid
                Dim group = MeetingList.Groups?.FirstOrDefault(Function(g) g.SelectableObject.GroupUID = groupUID)
                _selectedMeeting.GroupColor = If(group?.SelectableObject?.Color, -1)
                _selectedMeeting.GroupShortName = group?.SelectableObject?.ShortName
                OnMeetingChanged("MeetingGroup")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Besprechung when no meeting is loaded. With no meeting, writes are ignored.
    ''' </summary>
    Public Property MeetingType As TerminArten
        Get
            Return If(_meeting?.Type, TerminArten.Besprechung)
        End Get
        Set(value As TerminArten)
            If _meeting IsNot Nothing AndAlso _meeting.Type <> value Then
                _meeting.Type = value
                OnMeetingChanged("MeetingType")
            End If
        End Set
    End Property

#End Region

#Region "Readonly..."

    ''' <summary>
    ''' Returns "Keine" when there is no meeting or the meeting has no category name.
    ''' </summary>
    Public ReadOnly Property MeetingCategoryName As String
        Get
            Return If(_meeting?.CategoryName, "Keine")
        End Get
    End Property

#End Region

#Region "Selected Meeting"

#Region "Get-/Settable..."

    ''' <summary>
    ''' After storing the company, the businesses are refiltered. The previous factory is kept if it
    ''' is still offered, otherwise the first business is taken. At least one business must remain
    ''' after filtering, or First throws. Setting MeetingFactory then cascades into the departments.
    ''' </summary>
    Public Property MeetingCompany As Guid
        Get
            Return If(_meeting?.CompanyUID, Guid.Empty)
        End Get
        Set(value As Guid)
            If _meeting IsNot Nothing AndAlso Not _meeting.CompanyUID = value Then
                _meeting.CompanyUID = value
                OnMeetingChanged("MeetingCompany")

                Dim old = MeetingFactory
                SetBusinesses()
                If _businesses.Select(Function(x) x.BusinessUID).Contains(old) Then
                    MeetingFactory = old
                Else
                    MeetingFactory = _businesses.First.BusinessUID
                End If
            End If
        End Set
    End Property

    Public Property MeetingDocumentsFolder As String
        Get
            Return _meeting?.DocumentsFolder
        End Get
        Set(value As String)
            ' The value is passed through GetCuttedString with 1024 before comparing, so the
            ' result of that call is what gets compared and stored.
            value = GetCuttedString(value, 1024)
            If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.DocumentsFolder, value) Then
                _meeting.DocumentsFolder = value
                OnMeetingChanged("MeetingDocumentsFolder")
            End If
        End Set
    End Property

    ''' <summary>
    ''' After storing the factory, the departments are refiltered. The meeting's department is kept
    ''' if it is still offered, otherwise the first one is taken. Example: moving from factory F to
    ''' G drops a department tied only to F, so the first department valid for G is chosen. The
    ''' filtered list must not be empty, or First throws.
    ''' </summary>
    Public Property MeetingFactory As Guid
        Get
            Return If(_meeting?.BusinessUID, Guid.Empty)
        End Get
        Set(value As Guid)
            If _meeting IsNot Nothing AndAlso Not _meeting.BusinessUID = value Then
                _meeting.BusinessUID = value
                OnMeetingChanged("MeetingFactory")

                Dim old = _meeting.DepartmentUID
                SetDepartments()
                If _departments.Select(Function(x) x.DepartmentUID).Contains(old) Then
                    MeetingDepartment = old
                Else
                    MeetingDepartment = _departments.First.DepartmentUID
                End If

            End If
        End Set
    End Property

    Public Property MeetingFilesPrefix As String
        Get
            Return _meeting?.FilesPrefix
        End Get
        Set(value As String)
            ' Like the documents folder, the value is passed through GetCuttedString, here with
            ' 15, before comparing and storing.
            value = GetCuttedString(value, 15)
            If _meeting IsNot Nothing AndAlso Not String.Equals(_meeting.FilesPrefix, value) Then
                _meeting.FilesPrefix = value
                OnMeetingChanged("MeetingFilesPrefix")
            End If
        End Set
    End Property

#End Region

#End Region

#End Region


#End Region

End Class
End Namespace
