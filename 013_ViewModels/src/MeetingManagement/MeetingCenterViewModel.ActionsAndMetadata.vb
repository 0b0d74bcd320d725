' Adds the meeting view model's user actions and the loading of its selection lists. Most actions
' check that a meeting, agenda item, participant or injected command is present. They then ask a
' selection or dialog command for a value, copy its key and name into the meeting record and raise
' a change notification. A navigation group picks meetings relative to today and raises GoToDate
' with the chosen meeting's start. LoadMetadata collects all selection lists into one result
' object.
Imports ViewModels.Common.Commands
Imports Models.MeetingManagement
Imports ViewModels.Solrotro
Imports Models.Common
Imports HumanResourcesEnums
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Feeds.Commands
Imports ViewModels.Tasks
Imports Models.Solrotro
Imports ViewModels.Pins
Imports ViewModels.TaskManagement

Imports System.ComponentModel
Imports Models.Common.Collections
Imports Models.Feeds
Imports Models.Assignment
Imports Models.TaskManagement
Imports Models
Imports NodaTime
Imports ParticipantType = Models.MeetingManagement.ParticipantType

Namespace MeetingManagement

    Partial Public Class MeetingCenterViewModel
        Inherits AutoSaveViewModelBase
        Implements MeetingAlternativesViewModel.IAlternativesMessages

        ''' <summary>
        ''' Raised only through OnGoToDate, which the previous and next navigation call with the
        ''' selected meeting's start time.
        ''' </summary>
        Public Event GoToDate As GoToDateEventHandler

#Region "Aktionen auf des Meetings"
        ''' <summary>
        ''' Entfernt die Kundenansprechpartnerinformation
        ''' </summary>
        Public Sub RemoveCustomerAddress()
            ' Without a loaded meeting the call does nothing; otherwise the key is cleared and a
            ' change for the displayed name is announced.
            If _meeting IsNot Nothing Then
                _meeting.CustomerAddressUID = Nothing
                OnMeetingChanged("MeetingCustomerAddressName")
            End If
        End Sub

        ''' <summary>
        ''' Entfernt die Kundenprojektinformation
        ''' </summary>
        Public Sub RemoveCustomerProject()
            ' Same pattern as RemoveCustomerAddress, applied to the customer project key.
            If _meeting IsNot Nothing Then
                _meeting.CustomerProjectUID = Nothing
                OnMeetingChanged("MeetingCustomerProjectName")
            End If
        End Sub

        ''' <summary>
        ''' Für das Meeting eine Kategorie und Gruppe auswählen
        ''' </summary>
        Public Sub SetCategoryAndGroup()
            If CanSetCategoryAndGroup Then
                ' Item1 of the returned tuple carries the category and Item2 the group; both key
                ' and display name of each are copied onto the meeting.
                Dim result = _selectCategoryGroupCommand.GetCategoryAndGroup(KategorieTypen.Meeting, GruppeTypen.Meeting, False, False)

                ' A Nothing result leaves category and group unchanged.
                If result IsNot Nothing Then
                    _meeting.CategoryUID = result.Item1.CategoryUID
                    _meeting.CategoryName = result.Item1.Name

                    _meeting.GroupUID = result.Item2.GroupUID
                    _meeting.GroupName = result.Item2.Name

                    OnMeetingChanged("MeetingCategoryName")
                    OnPropertyChanged("MeetingGroupName")
                End If
            End If
        End Sub

        Public Sub SetDefaultContext()
            ' Both the meeting and the context command must exist; a Nothing context leaves the
            ' current default context untouched.
            If _meeting IsNot Nothing AndAlso _selectContextCommand IsNot Nothing Then
                'Kontext auswählen
                Dim context As TaskContext = _selectContextCommand.GetContext

                If context IsNot Nothing Then
                    _meeting.DefaultTaskContextUID = context.ContextUID
                    _meeting.DefaultTaskContextName = context.Name

                    OnMeetingChanged("MeetingDefaultContextName")
                End If
            End If
        End Sub

        Public Sub SetDefaultProject()
            ' The null-conditional chain yields Nothing when any service is missing, and the
            ' HasValue check then keeps the project selection, which needs the user's employment
            ' id, from opening.
            Dim userEmployment = _services?.GetEnvironmentProvider?.GetUserEmploymentId()

            If _meeting IsNot Nothing AndAlso _selectProjectCommand IsNot Nothing AndAlso userEmployment.HasValue Then
                Dim folder As TaskFolder = _selectProjectCommand.SelectProject(userEmployment.Value)

                If folder IsNot Nothing Then
                    _meeting.DefaultTaskProjectUID = folder.ProjectUID
                    _meeting.DefaultTaskProjectName = folder.Name

                    OnMeetingChanged("MeetingDefaultProjectName")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Ändert den Status des ausgewählten Tagesordnungspunkts
        ''' </summary>
        Public Sub SetSelectedTopState()
            ' Only acts with a selected agenda item; the chosen state is assigned through the
            ' TopState property rather than a field.
            If _selectedTop IsNot Nothing Then
                Dim state As NameValuePair(Of TerminAgendaStatus) = _selectAgendaStateCommand.GetState(_agendaStates)

                If state IsNot Nothing Then
                    TopState = state.Value
                End If
            End If

        End Sub


        ''' <summary>
        ''' Befestigt Pins auf dem Meeting
        ''' </summary>
        Public Sub EditPins()
            Try
                ' IsBusy is reset in Finally, so an exception from the pin editor cannot leave the
                ' view busy. The error goes to the exception handler with a localized message
                ' instead of propagating.
                IsBusy = True

                If _editPinsCommand IsNot Nothing Then
                    _editPinsCommand.EditPin(PinLinkTyp.Meeting, _meeting.MeetingUID, Nothing)
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService()?.ErrorEditPin, ex, NameOf(EditPins))
            Finally
                IsBusy = False
            End Try
        End Sub

        ''' <summary>
        ''' Zeigt die verknüpften Feeds an
        ''' </summary>
        Public Sub ShowFeeds()
            If CanShowFeeds Then
                _showFeedsCommand.ShowFeeds(LinkTypes.Meeting, _meeting.MeetingUID)
            End If
        End Sub

        Public Sub WriteParticipantFeed()
            ' Feeds are addressed to employees only, so selecting a customer contact or other
            ' participant type does nothing. The title is built by the localization service from
            ' the meeting title.
            If IsParticipantSelected AndAlso _selectedParticipant.Type = ParticipantType.Employee Then
                Dim command As IFeedEntryCommand = _commands?.GetCreateFeedCommand()

                If command IsNot Nothing Then
                    Dim presets As New CreateFeedPresets()

                    presets.MeetingUID = _meeting.MeetingUID
                    presets.ReceiverUID = _selectedParticipant.TypeItemUID
                    presets.Titel = _services?.GetLocalizationService()?.NewMeetingFeed(_meeting.Title)

                    command.CreateFeed(presets)
                End If
            End If
        End Sub

        Public Sub WriteMeetingFeed()
            ' The command provider is asked twice; the first call only decides whether a feed can
            ' be written at all.
            If _commands?.GetCreateFeedCommand() IsNot Nothing Then
                ' Receivers are all employee participants except the current user's own entry;
                ' when _userParticipant is Nothing nobody is excluded. E.g. A (employee, the
                ' user), B (employee) and C (customer contact) yield just B.
                Dim uids = _participants.Where(Function(s) s.Type = ParticipantType.Employee AndAlso If(_userParticipant IsNot Nothing, s.TypeItemUID <> _userParticipant.TypeItemUID, True)).Select(Function(s) s.TypeItemUID)

                ' The query is lazy, so Count runs the filter; with no other employee participant
                ' no feed is created.
                If uids IsNot Nothing AndAlso uids.Count > 0 Then
                    Dim command As IFeedEntryCommand = _commands.GetCreateFeedCommand()

                    If command IsNot Nothing Then
                        Dim presets As New CreateFeedPresets()

                        presets.MeetingUID = _meeting.MeetingUID
                        presets.ReceiverUIDs = uids
                        presets.Titel = _services?.GetLocalizationService()?.NewMeetingFeed(_meeting.Title)
                        ' A missing begin or end date falls back to today's date in the feed text.
                        presets.Text = _services?.GetLocalizationService()?.NewMeetingFeedText(If(_meeting?.Begin, Date.Today), If(_meeting?.End, Date.Today), _meeting?.City)

                        command.CreateFeed(presets)
                    End If
                End If
            End If
        End Sub

        Public ReadOnly Property CanPrintMeeting As Boolean
            Get
                ' True when the command provider supplies a print report command.
                Return _commands.GetPrintReportCommand IsNot Nothing
            End Get
        End Property


        Public Sub ShowAgendaDiagramm()
            If _showAgendaDiagrammCommand IsNot Nothing AndAlso Tops IsNot Nothing Then
                ' ToList passes a new list of the current agenda items rather than the Tops
                ' collection itself.
                _showAgendaDiagrammCommand.ShowDiagramm(Tops.ToList())
            End If
        End Sub


        Public Sub SelectSprint()
            If _selectSprintCommand IsNot Nothing Then
                ' The current sprint key, or Nothing without a meeting, is passed to the
                ' selection; the result is only applied if a meeting is loaded.
                Dim sprint As Sprint = _selectSprintCommand.SelectSprint(_meeting?.SprintUID)

                If sprint IsNot Nothing AndAlso _meeting IsNot Nothing Then
                    _meeting.SprintUID = sprint.SprintUID
                    _meeting.SprintName = sprint.Name
                    OnMeetingChanged("MeetingSprint")
                End If
            End If
        End Sub

        Public Sub RemoveSprint()
            ' The key becomes Nothing and the name an empty string, and both are announced under
            ' one property name.
            _meeting.SprintUID = Nothing
            _meeting.SprintName = String.Empty

            OnMeetingChanged("MeetingSprint")
        End Sub

        Public Sub ShowParticipantInfo()
            If IsParticipantSelected Then
                ' Only customer contacts have an info view here; every other participant type is
                ' ignored.
                Select Case _selectedParticipant.Type
                    Case ParticipantType.CustomerContact
                        _commands?.GetShowCustomerContactInfoCommand?.ShowContactPersonInfo(_selectedParticipant.TypeItemUID)
                    Case Else
                        'Do nothing
                End Select
            End If
        End Sub
#End Region


#Region "Aufgaben"
        ''' <summary>
        ''' Initialisiert die Daten für eine neue Aufgabe des Teilnehmers
        ''' </summary>
        Private Function GetNewParticipantTaskData() As Models.Tasks.NewTaskData
            ' Without a user employment id no task data is built and Nothing is returned.
            Dim creator = _services?.GetEnvironmentProvider?.GetUserEmploymentId

            If creator Is Nothing Then
                Return Nothing
            End If

            ' Fresh key for the task that the returned data will create.
            Dim newId As Guid = Guid.NewGuid()

            ' The participant type routes the assignment. A customer contact becomes the customer
            ' reference partner and an employee the editor, and the other field stays Nothing.
            ' Other keys come from the meeting's defaults, a missing default project becomes
            ' Guid.Empty, and the task is linked to the selected meeting.
            Dim data As New Models.Tasks.NewTaskData With
            {
                .ContextUID = _meeting.DefaultTaskContextUID,
                .CreatorEmploymentUID = creator.Value,
                .CustomerProjectUID = _meeting.CustomerProjectUID,
                .CustomerReferencePartnerUID = If(_selectedParticipant.Type = ParticipantType.CustomerContact, _selectedParticipant.TypeItemUID, CType(Nothing, Guid?)),
                .CustomerUID = _meeting.CustomerUID,
                .DepartmentUID = _meeting.DepartmentUID,
                .EditorUID = If(_selectedParticipant.Type <> ParticipantType.Employee, CType(Nothing, Guid?), _selectedParticipant.TypeItemUID),
                .FactoryUID = _meeting.BusinessUID,
                .Kind = TaskArten.MeetingNotiz,
                .MeetingUIDs = {_selectedMeeting.MeetingUID},
                .ParentTaskOrAnsweredFeedUID = _meeting.DefaultParentTaskUID,
                .ProjectUID = If(_meeting.DefaultTaskProjectUID, Guid.Empty),
                .TaskOrFeedUID = newId
            }

            Return data
        End Function

        Public Sub RemoveParticipantTaskAsync()
            ' Only acts when the participant task list has a selected task.
            If ParticipantTasks.SelectedTask IsNot Nothing Then
                Try
                    IsBusy = True
                    ParticipantTasks.DeleteTask()
                Catch ex As Exception
                    ' On failure the error is reported and HasChanges is set to True; IsBusy is
                    ' cleared in either case.
                    _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService()?.ErrorDeletingTask, ex, NameOf(RemoveParticipantTaskAsync))

                    HasChanges = True
                Finally
                    IsBusy = False
                End Try
            End If
        End Sub

#End Region


#Region "Private Funktionen"

        ''' <summary>
        ''' Löst das Ereignis GoToDate aus
        ''' </summary>
        Private Sub OnGoToDate(day As Date)
            RaiseEvent GoToDate(Me, day)
        End Sub

        Private Sub SelectNearestMeetingInCurrentWeek(Optional weekOrientationDay As Date? = Nothing)
            ' The week is taken around the given day, or today when none is passed, with the
            ' bounds from the ViewModelBase helpers.
            Dim firstDay = ViewModelBase.GetFirstDayOfWeek(If(weekOrientationDay, Date.Today))
            Dim lastDay = ViewModelBase.GetLastDayOfWeek(If(weekOrientationDay, Date.Today))

            ' Meetings within the week, newest first, so FirstOrDefault on this sequence gives the
            ' latest one.
            Dim result = MeetingList.Meetings.Where(Function(s) s.Groupable_Date >= firstDay AndAlso s.Groupable_Date <= lastDay).OrderByDescending(Function(s) s.Groupable_Date)

            If result IsNot Nothing OrElse result.Count > 0 Then
                ' The earliest meeting from today onward is preferred; if the week holds only past
                ' meetings, the latest of them is chosen. E.g. meetings on Monday, Wednesday and
                ' Friday in the week: today Tuesday selects Wednesday, today Saturday selects
                ' Friday.
                Dim futureMeetings = result.Where(Function(s) s.Groupable_Date.Date >= Date.Today).OrderBy(Function(s) s.Groupable_Date)

                If futureMeetings IsNot Nothing AndAlso futureMeetings.Count > 0 Then
                    SelectedMeeting = futureMeetings.FirstOrDefault
                Else
                    SelectedMeeting = result.FirstOrDefault
                End If
            Else
                SelectedMeeting = Nothing
            End If
        End Sub

        Public ReadOnly Property HasPreviousMeetings As Boolean
            Get
                If MeetingList.Meetings IsNot Nothing Then
                    ' Date.Today is midnight, so a meeting dated today never counts as previous.
                    Return MeetingList.Meetings.Where(Function(s) s.Groupable_Date < Date.Today).Count > 0
                End If

                Return False
            End Get
        End Property

        Public Sub SelectNearestPreviousMeeting()
            ' Meetings with IsDayNotFix set are skipped; ascending order with LastOrDefault picks
            ' the latest fixed-day meeting before today. The view is then moved to its start time
            ' through GoToDate.
            SelectedMeeting = MeetingList.Meetings.Where(Function(s) s.IsDayNotFix = False AndAlso s.Groupable_Date < Date.Today).OrderBy(Function(s) s.Groupable_Date).LastOrDefault

            If SelectedMeeting IsNot Nothing Then
                OnGoToDate(_selectedMeeting.StartTime)
            End If
        End Sub


        Public ReadOnly Property HasNextMeetings As Boolean
            Get
                If MeetingList.Meetings IsNot Nothing Then
                    ' A meeting today with a time after midnight counts as next, since the
                    ' comparison is against today's midnight.
                    Return MeetingList.Meetings.Where(Function(s) s.Groupable_Date > Date.Today).Count > 0
                End If

                Return False
            End Get
        End Property

        Public Sub SelectNearestNextMeeting()
            ' Earliest fixed-day meeting after today's midnight; Nothing if there is none, in
            ' which case no GoToDate is raised.
            SelectedMeeting = MeetingList.Meetings.Where(Function(s) s.IsDayNotFix = False AndAlso s.Groupable_Date > Date.Today).OrderBy(Function(s) s.Groupable_Date).FirstOrDefault

            If SelectedMeeting IsNot Nothing Then
                OnGoToDate(_selectedMeeting.StartTime)
            End If
        End Sub

#End Region

#Region "ListData"
        ''' <summary>
        ''' Lädt die Daten der Auswahllisten
        ''' </summary>
        Private Function LoadMetadata() As MetadataLoadResult
            ' Each list is fetched by its own helper in turn; Projects can be Nothing when no user
            ' employment id is available.
            Dim result As New MetadataLoadResult() With
                {
                    .Businesses = GetBusinesses(),
                    .Companies = GetCompanies(),
                    .Departments = GetDepartments(),
                    .Types = GetTypes(),
                    .Projects = GetProjects(),
                    .AgendaStates = GetAgendaStates(),
                    .RtfTemplates = GetRtfTemplates()
                }

            Return result
        End Function

        Private Function GetTypes() As List(Of NameValuePair(Of TerminArten))
            ' One entry per TerminArten value, labelled with its German enum name.
            Return NameValuePair(Of TerminArten).CreateList(Function(x) EnumNames.GetGermanName(x))
        End Function

        Private Function GetCompanies() As List(Of Company)
            Dim result As New List(Of Company)

            ' The leading "Alle" entry has no company or organization key and colour -1, and
            ' precedes the repository rows.
            result.Add(New Company With
                       {
                           .Color = -1,
                           .CompanyUID = Nothing,
                           .OrganizationUID = Nothing,
                           .Name = "Alle"}
                       )

            ' If the filter resolver or its company list is missing, a single Guid.Empty is passed
            ' as the filter. Rows are ordered by SortId, then by Name.
            result.AddRange(
                _repository.Companies.GetCompanies(If(_services?.GetFilterResolver()?.GetCompanies(), New Guid() {Guid.Empty})).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name)
            )

            Return result
        End Function

        Private Function GetBusinesses() As List(Of Business)
            Dim result As New List(Of Business)

            ' "Alle" entry with no keys and SortId -1, placed first ahead of the sorted rows.
            result.Add(New Business With
                       {
                           .BusinessUID = Nothing,
                           .Color = -1,
                           .CompanyUID = Nothing,
                           .Name = "Alle",
                           .RegionUID = Nothing,
                           .SortId = -1}
                       )

            ' Same filter fallback and ordering as for companies; the two False flags are passed
            ' through to the repository.
            result.AddRange(
                _repository.Businesses.GetBusinesses(If(_services?.GetFilterResolver()?.GetBusinesses(), New Guid() {Guid.Empty}), False, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name)
            )

            Return result
        End Function


        Private Function GetDepartments() As List(Of Department)
            Dim result As New List(Of Department)

            ' Unlike the company and business entries, this "Alle" entry uses Guid.Empty as its
            ' key and lists Guid.Empty as its only business.
            result.Add(New Department With
                       {
                           .Businesses = {Guid.Empty},
                           .Color = -1,
                           .DepartmentUID = Guid.Empty,
                           .Name = "Alle",
                           .SortId = -1}
                       )

            Dim factoryUID = MeetingFactory

            result.AddRange(
                _repository.Departments.GetDepartments(If(_services?.GetFilterResolver()?.GetDepartments(), New Guid() {Guid.Empty}), False, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name)
            )

            Return result

        End Function

        Private Function GetAgendaStates() As List(Of NameValuePair(Of TerminAgendaStatus))
            ' Besides the German name, the second function maps each entry to the integer of its
            ' enum value.
            Return NameValuePair(Of TerminAgendaStatus).CreateList(Function(x) EnumNames.GetGermanName(x),
                                                                   Function(x) CInt(x.Value))
        End Function

        Private Function GetProjects() As List(Of TaskFolder)
            Dim userEmployment = _services?.GetEnvironmentProvider?.GetUserEmploymentId

            ' Nothing is returned, not an empty list, when no user employment id exists.
            If userEmployment Is Nothing Then
                Return Nothing
            End If

            Return _repository.TaskFolders.GetEmploymentFolders(userEmployment.Value).ToList()
        End Function

        Private Function GetRtfTemplates() As List(Of RtfTemplateFile)
            ' Without a template command an empty list is returned; otherwise the template paths
            ' are sorted by name.
            Return If(_getRtfTemplatesCommand Is Nothing, New List(Of RtfTemplateFile), _getRtfTemplatesCommand.GetTemplatePaths().OrderBy(Function(x) x.Name).ToList)
        End Function

#End Region

    End Class

End Namespace
