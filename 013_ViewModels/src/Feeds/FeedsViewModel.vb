' Loads the feed list for a view in one of two modes: feeds tied to a linked customer, customer
' project, event, meeting, task or sprint, or the conversation between two employments.
' LoadFeedsAsync and LoadFeedConversationAsync record their arguments and the mode, then run
' repository queries on background tasks and replace Feeds. A change to any of the four filter
' properties starts LoadFilteredFeedsAsync, which repeats the last recorded mode with the current
' filter values and drops results that a newer reload has overtaken. GetNewFeedData reads the same
' link fields to preset a new feed's link.
Imports Models.Feeds
Imports Models.Tenant
Imports ViewModels.Feeds.Commands
Imports ViewModels.Feeds.Queries
Imports System.Collections.ObjectModel
Imports ViewModels.Services
Imports HumanResourcesEnums
Imports Models.Repositories
Imports Models.TaskManagement
Imports Models.CustomerManagement
Imports ViewModels.CustomerManagement
Imports Models.MeetingManagement.Entities
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Sprints.Queries
Imports ViewModels.Common
Imports ViewModels.Tasks
Imports ViewModels.Common.Commands
Imports ViewModels.Notes
Imports Models.Common
Imports Models.ProjectManagement
Imports ViewModels.ProjectManagement
Imports Employment = Models.Feeds.Employment

Namespace Feeds
Public Class FeedsViewModel
    Inherits FeedsViewModelBase

    ''' <summary>
    ''' Records which loader ran last, so that a filter reload repeats the same kind of query.
    ''' </summary>
    Private Enum LoadingMethod
        FromLink
        Conversation
    End Enum

#Region "Constructor"

    Public Sub New(repository As Models.Solrotro.ISolrotroUnitOfWork, exceptionHandler As IExceptionHandler, localizationService As IViewModelStringsService, userEmploymentUID As Guid, programId As ProgrammIds, Optional feedEntryCommand As IFeedEntryCommand = Nothing, Optional editTaskCommand As IEditTaskCommand = Nothing, Optional editMeetingCommand As IEditMeetingCommand = Nothing, Optional editCustomerCommand As IEditCustomerCommand = Nothing, Optional editCustomerProjectCommand As IEditCustomerProjectCommand = Nothing, Optional getStateCommand As IGetStateCommand = Nothing, Optional editStickersCommand As IEditStickersCommand = Nothing, Optional editNotesCommand As IEditLinkedNotesCommand = Nothing, Optional showFeedCommand As IShowFeedCommand = Nothing, Optional loadingNotificationService As ILoadingNotificationService = Nothing)
        MyBase.New(repository, exceptionHandler, localizationService, userEmploymentUID, programId, feedEntryCommand, editTaskCommand, editMeetingCommand, editCustomerCommand, editCustomerProjectCommand, editStickersCommand, editNotesCommand, showFeedCommand, loadingNotificationService)

        ' The query helpers below read this field, including from the background tasks.
        _repository = repository
    End Sub

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' By default on-hold, read and unread feeds are all shown, and read feeds are limited to the
    ''' last 3 days.
    ''' </summary>
    Private _showFeedsOnHold As Boolean = True
    Private _showReadFeeds As Boolean = True
    Private _showReadFeedsOfLastDays As Integer = 3
    Private _showUnreadFeeds As Boolean = True

    ''' <summary>
    ''' Set by LoadFeedsAsync. GetNewFeedData and link-mode filter reloads read them.
    ''' </summary>
    Private _linkType As LinkTypes
    Private _linkUID As Guid
    Private _linkedObjectName As String
    Private _loadingMethod As LoadingMethod
    ''' <summary>
    ''' Set by LoadFeedConversationAsync and replayed by conversation-mode filter reloads.
    ''' </summary>
    Private _conversationEmploymentId As Guid
    Private _conversationPartnerEmploymentId As Guid
    ''' <summary>
    ''' Counts filter reloads; only the latest one may replace the feed list.
    ''' </summary>
    Private _filterReloadVersion As Integer

#End Region

#Region "Properties"

    Public Property ShowFeedsOnHold As Boolean
        Get
            Return _showFeedsOnHold
        End Get
        Set(ByVal value As Boolean)
            ' The setter only acts on a real change, so setting the same value triggers no reload.
            ' The reload is an Async Sub and is not awaited, so the setter returns at once. In
            ' conversation mode, only the day window reaches the query, but these flags still
            ' cause a reload.
            If _showFeedsOnHold <> value Then
                _showFeedsOnHold = value
                OnPropertyChanged()
                LoadFilteredFeedsAsync()
            End If
        End Set
    End Property

    Public Property ShowReadFeeds As Boolean
        Get
            Return _showReadFeeds
        End Get
        Set(ByVal value As Boolean)
            If _showReadFeeds <> value Then
                _showReadFeeds = value
                OnPropertyChanged()
                LoadFilteredFeedsAsync()
            End If
        End Set
    End Property

    Public Property ShowReadFeedsOfLastDays As Integer
        Get
            Return _showReadFeedsOfLastDays
        End Get
        Set(ByVal value As Integer)
            If _showReadFeedsOfLastDays <> value Then
                _showReadFeedsOfLastDays = value
                OnPropertyChanged()
                LoadFilteredFeedsAsync()
            End If
        End Set
    End Property

    Public Property ShowUnreadFeeds As Boolean
        Get
            Return _showUnreadFeeds
        End Get
        Set(ByVal value As Boolean)
            If _showUnreadFeeds <> value Then
                _showUnreadFeeds = value
                OnPropertyChanged()
                LoadFilteredFeedsAsync()
            End If
        End Set
    End Property

    Public Property LinkedObjectName As String
        Get
            Return _linkedObjectName
        End Get
        Private Set(ByVal value As String)
            ' String.Equals also accepts Nothing on either side, so a lookup that found no name
            ' still compares without throwing.
            If Not String.Equals(_linkedObjectName, value) Then

                _linkedObjectName = value
                OnPropertyChanged()
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Starts each new feed with a fresh UID and, when a link was loaded, the matching link UID.
    ''' </summary>
    Protected Overrides Function GetNewFeedData() As CreateFeedPresets
        Dim newFeedData = New CreateFeedPresets With {.FeedUID = Guid.NewGuid()}

        'create feed with connection to customer, customer project, event, meeting, task or sprint if linked
        If _linkType <> Nothing _
            AndAlso Not _linkUID = Guid.Empty Then

            ' Each case sets exactly one of the link UIDs. Link types not listed here add no link.
            Select Case _linkType
                Case LinkTypes.Customer
                    newFeedData.CustomerUID = _linkUID
                Case LinkTypes.CustomerProject
                    newFeedData.CustomerProjectUID = _linkUID
                Case LinkTypes.Event
                    newFeedData.EventUID = _linkUID
                Case LinkTypes.Meeting
                    newFeedData.MeetingUID = _linkUID
                Case LinkTypes.Task
                    newFeedData.TaskUID = _linkUID
                Case LinkTypes.Sprint
                    newFeedData.SprintUID = _linkUID
            End Select
        End If

        Return newFeedData
    End Function

    ''' <summary>
    ''' The ?. operator yields Nothing when an entity is not found. Event and any other type get an
    ''' empty string, so an event link shows no name.
    ''' </summary>
    Private Function GetLinkedObjectName(linkType As LinkTypes, linkUID As Guid) As String
        Select Case linkType
            Case LinkTypes.Customer
                Return _repository.Customer.GetCustomer(linkUID)?.Name
            Case LinkTypes.CustomerProject
                Return _repository.CustomerProjects.GetItem(linkUID)?.Name
            Case LinkTypes.Meeting
                Return _repository.SolrotroMeetings.GetMeeting(linkUID)?.Title
            Case LinkTypes.Task
                Return _repository.Tasks.GetTask(linkUID)?.Name
            Case LinkTypes.Sprint
                Return _repository.Sprints.GetSprint(linkUID)?.Name
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Finds the ids of receivers that are relevant to the employment and its teams. It then
    ''' queries the feeds for the link with the current filter flags, newest first, and adds the
    ''' conversation answers to those feeds. The employment is returned alongside, but both callers
    ''' use only Item1.
    ''' </summary>
    Private Function GetFeeds(employmentUID As Guid, linkType As LinkTypes, linkUID As Guid) As Tuple(Of ObservableCollection(Of Feed), Employment)

        ' If the lookup yields Nothing, reading Teams throws. Both callers catch the exception and
        ' empty the list.
        Dim currentEmployment = _repository.Employments.GetItem(employmentUID)

        Dim receivedObjectIdsQuery = New GetEmploymentFeedReceiversQuery(employmentUID, currentEmployment.Teams)
        Dim relevantForEmploymentIds = _repository.Receivers.GetReceivedObjectIds(receivedObjectIdsQuery).Select(Function(x) x)

        Dim getFeedsQuery = New FeedsForLinkedObjectQuery(employmentUID, relevantForEmploymentIds, linkType, linkUID, _showFeedsOnHold, _showUnreadFeeds, _showReadFeeds, _showReadFeedsOfLastDays)
        Dim relevantFeeds = _repository.Feeds.GetItems(employmentUID, getFeedsQuery).OrderByDescending(Function(x) x.CreatedAt)

        Dim getConversationAnswersQuery = New GetConversationAnswersQuery(employmentUID, relevantFeeds)
        Dim conversationAnswers = _repository.Feeds.GetItems(employmentUID, getConversationAnswersQuery).Select(Function(x) x)
        ' Union keeps the sorted feeds first, then adds the answers not already present.
        ' Duplicates are judged by Feed's default equality.
        Return New Tuple(Of ObservableCollection(Of Feed), Employment)(New ObservableCollection(Of Feed)(relevantFeeds.Union(conversationAnswers)), currentEmployment)
    End Function

    Private Function GetFeedConversation(employmentId As Guid, partnerEmploymentId As Guid, showReadFeedsOfLastDays As Integer) As IEnumerable(Of Feed)
        Return _repository.Feeds.GetFeedConversation(employmentId, partnerEmploymentId, showReadFeedsOfLastDays)
    End Function

    ''' <summary>
    ''' Runs the name lookup and then the feed query, each on a background task. Await resumes on
    ''' the calling context, so LinkedObjectName and Feeds are assigned there. On any error, the
    ''' handler receives the localized message and the list is emptied. IsBusy is cleared in every
    ''' case.
    ''' </summary>
    Public Async Function LoadFeedsAsync(employmentUID As Guid, linktype As LinkTypes, linkUID As Guid) As Task

        ' These are stored before the try, so a filter change made while this load is running, or
        ' after it failed, reloads this same link.
        _employmentUID = employmentUID
        _linkType = linktype
        _linkUID = linkUID

        _loadingMethod = LoadingMethod.FromLink

        Try
            IsBusy = True

            LinkedObjectName = Await Task.Factory.StartNew(Function() GetLinkedObjectName(linktype, linkUID))
            Dim readData = Await Task.Factory.StartNew(Function() GetFeeds(employmentUID, linktype, linkUID))
            Feeds = readData.Item1

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadFeedsAsync))
            Feeds = New ObservableCollection(Of Feed)()
        Finally
            IsBusy = False
        End Try
    End Function

    Public Async Function LoadFeedConversationAsync(employmentId As Guid, partnerEmploymentId As Guid) As Task

        Try
            IsBusy = True
            _conversationEmploymentId = employmentId
            _conversationPartnerEmploymentId = partnerEmploymentId

            _loadingMethod = LoadingMethod.Conversation

            ' If the partner employment lookup yields Nothing, the member access throws and the
            ' catch empties the list.
            LinkedObjectName = Await Task.Factory.StartNew(Function() _repository.Employment.GetEmployment(partnerEmploymentId).EmployeeName)

            ' The lambda reads the day-window field when it runs on the background thread, not
            ' when the call started.
            Dim conversationFeeds = Await Task.Factory.StartNew(Function() GetFeedConversation(employmentId, partnerEmploymentId, _showReadFeedsOfLastDays))

            Feeds = New ObservableCollection(Of Feed)(conversationFeeds)

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadFeedConversationAsync))
            Feeds = New ObservableCollection(Of Feed)()
        Finally
            IsBusy = False
        End Try

    End Function

    ''' <summary>
    ''' Each call raises the version counter and remembers its own number. After the await, it only
    ''' writes Feeds if no newer call has started. Example: toggling ShowReadFeeds gives version 1
    ''' and then toggling ShowUnreadFeeds gives version 2. If call 1 finishes last, 1 is not 2, so
    ''' its result is dropped. BusyOperations counts reloads that overlap, not a single flag.
    ''' </summary>
    Private Async Sub LoadFilteredFeedsAsync()

        ' Declared outside the try so the catch can also run the staleness check.
        Dim reloadVersion As Integer = 0

        Try
            BusyOperations += 1
            _filterReloadVersion += 1
            reloadVersion = _filterReloadVersion
            ' The fields are copied on the calling thread. A change made while the query runs
            ' starts its own reload and does not alter this one.
            Dim reloadLoadingMethod = _loadingMethod
            Dim reloadEmploymentUID = _employmentUID
            Dim reloadLinkType = _linkType
            Dim reloadLinkUID = _linkUID
            Dim reloadConversationEmploymentId = _conversationEmploymentId
            Dim reloadConversationPartnerEmploymentId = _conversationPartnerEmploymentId
            Dim reloadShowReadFeedsOfLastDays = _showReadFeedsOfLastDays

            Dim filteredFeeds As IEnumerable(Of Feed) = Await Task.Factory.StartNew(Function()
                                                                                        Dim getFeedsData = Function() As IEnumerable(Of Feed)
                                                                                                               Dim returnValue As IEnumerable(Of Feed)

                                                                                                               ' The values were copied before the background task
                                                                                                               ' started, so it uses the filter values current at
                                                                                                               ' that moment.
                                                                                                               Select Case reloadLoadingMethod
                                                                                                                   Case LoadingMethod.FromLink
                                                                                                                       returnValue = GetFeeds(reloadEmploymentUID, reloadLinkType, reloadLinkUID).Item1
                                                                                                                   Case LoadingMethod.Conversation
                                                                                                                       returnValue = GetFeedConversation(reloadConversationEmploymentId, reloadConversationPartnerEmploymentId, reloadShowReadFeedsOfLastDays)
                                                                                                                   Case Else
                                                                                                                       returnValue = {}
                                                                                                               End Select

                                                                                                               Return returnValue
                                                                                                           End Function

                                                                                        Return getFeedsData.Invoke()
                                                                                    End Function)
            ' Only the newest reload may replace the list, whatever order the background tasks
            ' finish in.
            If reloadVersion = _filterReloadVersion Then
                Feeds = New ObservableCollection(Of Feed)(filteredFeeds)
            End If

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadFilteredFeedsAsync))
            ' A stale reload that fails still reports its error, but it does not clear the results
            ' of a newer reload.
            If reloadVersion = _filterReloadVersion Then
                Feeds = New ObservableCollection(Of Feed)()
            End If
        Finally
            ' The decrement is in Finally so the busy count returns to its earlier value after
            ' success and after failure.
            BusyOperations -= 1
        End Try

    End Sub

#End Region

End Class
End Namespace
