' Loads everything shown for one meeting from the repository and bundles it into a MeetingData
' object. GetMeetingData looks up the meeting first and then pulls in its agenda, participants,
' protocols, attachments, reservations, alternatives and votings. Some steps depend on earlier
' ones. Protocols are queried by the agenda's top ids and matched to the loaded participants.
' Votings are queried by the loaded alternatives' ids. Most of the lists are sorted before they
' are returned, by SortId, name or day.
Imports HumanResources.Common
Imports HumanResourcesEnums
Imports Models
Imports Models.Assignment
Imports Models.Common
Imports Models.Common.Collections
Imports Models.CustomerManagement
Imports Models.Documents
Imports Models.Documents.IO
Imports Models.Documents.Rtf
Imports Models.Employees
Imports Models.MeetingManagement
Imports Models.TaskManagement
Imports NodaTime
Imports ViewModels.Services
Imports ViewModels.Common
Imports Models.PersonalManagement
Imports Models.Documents.Extensions
Imports ViewModels.MeetingManagement

Namespace MeetingManagement
    Partial Public Class MeetingCenterViewModel
        Inherits AutoSaveViewModelBase
        Implements MeetingAlternativesViewModel.IAlternativesMessages

        ''' <summary>
        ''' Holds the lookup lists as plain public fields: agenda states, meeting types, companies,
        ''' departments, businesses, projects and RTF templates.
        ''' </summary>
        Private Class MetadataLoadResult
            Public AgendaStates As List(Of NameValuePair(Of TerminAgendaStatus))
            Public Businesses As List(Of Business)
            Public Companies As List(Of Company)
            Public Departments As List(Of Department)
            Public Projects As List(Of TaskFolder)
            Public RtfTemplates As List(Of RtfTemplateFile)
            Public Types As List(Of NameValuePair(Of TerminArten))
        End Class

        ''' <summary>
        ''' Holds the result of GetMeetingData. Tops, participants and alternatives are
        ''' ObservableCollections, while protocols, reservations and votings are plain Lists.
        ''' </summary>
        Private Class MeetingData
            Public Meeting As Meeting
            Public Tops As ObservableCollection(Of MeetingTop)
            Public Protocols As List(Of Protocol)
            Public Participants As ObservableCollection(Of Participant)
            Public Reservations As List(Of Reservation)
            Public Alternatives As ObservableCollection(Of MeetingAlternative)
            Public Votings As List(Of AlternativeVoting)
        End Class

        ''' <summary>
        ''' Reads the agenda of _selectedMeeting rather than taking an id. With no meeting selected
        ''' it returns an empty collection, so callers never receive Nothing.
        ''' </summary>
        Private Function LoadAgenda() As ObservableCollection(Of MeetingTop)
            If _selectedMeeting Is Nothing Then Return New ObservableCollection(Of MeetingTop)
            Dim list = _repository.Tops.GetMeetingTops(_selectedMeeting.MeetingUID) _
                .OrderBy(Function(x) x.SortId)
            Return New ObservableCollection(Of MeetingTop)(list)
        End Function

        Public Event MeetingChanging As MeetingChangingEventHandler
        Public Event MeetingChanged As MeetingChangedEventHandler
        Public Event MeetingDataLoaded As MeetingDataLoadedEventHandler

        ''' <summary>
        ''' Raises MeetingDataLoaded with this view model as the sender. It is public so code
        ''' outside this method set can signal when loading is finished.
        ''' </summary>
        Public Sub OnMeetingDataLoaded()
            RaiseEvent MeetingDataLoaded(Me)
        End Sub
        ''' <summary>
        ''' An unknown meeting id still gives a complete bundle: Meeting is Nothing and every
        ''' collection is empty. Callers can therefore test Meeting alone without null-checking the
        ''' collections.
        ''' </summary>
        Private Function GetMeetingData(meetingId As Guid) As MeetingData
            Dim meeting = _repository.Meetings.GetMeeting(meetingId)
            If meeting Is Nothing Then
                Return New MeetingData With {
                    .Alternatives = New ObservableCollection(Of MeetingAlternative),
                    .Meeting = Nothing,
                    .Participants = New ObservableCollection(Of Participant),
                    .Protocols = New List(Of Protocol),
                    .Reservations = New List(Of Reservation),
                    .Tops = New ObservableCollection(Of MeetingTop),
                    .Votings = New List(Of AlternativeVoting)
                }
            End If
            Dim tops = GetAgenda(meetingId)
            Dim participants = GetParticipants(meetingId)
            ' This step must come after GetAgenda and GetParticipants. Protocols are looked up by
            ' the agenda's top ids, and writer details are filled in from the participant list.
            Dim protocols = GetProtocols(tops.Select(Function(x) x.TopUID), participants)
            GetAttachments(meetingId)
            Dim reservations = GetReservations(meetingId)
            Dim alternatives = GetAlternatives(meetingId)
            ' This step must come after GetAlternatives, because votings are fetched only for the
            ' ids of the alternatives just loaded.
            Dim votings = GetVotings(alternatives.Select(Function(x) x.AlternativeUID))
            Return New MeetingData With {
                .Alternatives = alternatives,
                .Meeting = meeting,
                .Participants = participants,
                .Protocols = protocols,
                .Reservations = reservations,
                .Tops = tops,
                .Votings = votings
            }
        End Function
        Private Function GetAgenda(meetingId As Guid) As ObservableCollection(Of MeetingTop)
            Dim list = _repository.Tops.GetMeetingTops(meetingId) _
                .OrderBy(Function(x) x.SortId)
            Return New ObservableCollection(Of MeetingTop)(list)
        End Function
        Private Function GetProtocols(topIds As IEnumerable(Of Guid), participants As IEnumerable(Of Participant)) As List(Of Protocol)
            ' With no agenda items, the repository is not queried and an empty list is returned.
            If topIds.Count = 0 Then Return New List(Of Protocol)
            ' Fetches only top-linked protocols for the given tops, ordered by SortId. The
            ' materialized list is what gets the writer fields set below.
            Dim protocols = _repository.Protocols.GetProtocols(ProtokollLinkTypen.Top, topIds, Nothing).OrderBy(Function(x) x.SortId).ToList()
            For Each protocol In protocols
                If protocol.WriterUID IsNot Nothing Then
                    ' Writer details are matched by TypeItemUID against participants. If no
                    ' participant matches, the three writer fields are set to Nothing rather than
                    ' left unchanged.
                    Dim writer = participants.FirstOrDefault(Function(p) p.TypeItemUID = protocol.WriterUID)
                    protocol.WriterImage = writer?.TypeItemFoto
                    protocol.WriterName = writer?.TypeItemName
                    protocol.WriterShortname = writer?.TypeItemShortName
                End If
            Next
            Return protocols
        End Function
        Private Function GetAttachments(meetingId As Guid) As ObservableCollection(Of Document)
            ' If _services or its environment provider is Nothing, the null-conditional chain
            ' yields Nothing. GetValueOrDefault then passes the default value of the visibility
            ' level type. Attachments are sorted by name.
            Dim attachments = _repository.Attachments.GetAttachments(AnhangLinkTypen.Termin, meetingId, (_services?.GetEnvironmentProvider()?.GetVisibilityLevel()).GetValueOrDefault()) _
                .OrderBy(Function(x) x.Name)
            Return New ObservableCollection(Of Document)(attachments)
        End Function
        Private Function GetParticipants(meetingId As Guid) As ObservableCollection(Of Participant)
            ' Participants with equal SortId are ordered by name. For example, entries (1,"B"),
            ' (1,"A") and (0,"C") come out as C, A, B.
            Dim list = _repository.Participants.GetParticipants(meetingId) _
                .OrderBy(Function(x) x.SortId) _
                .ThenBy(Function(x) x.TypeItemName)
            Return New ObservableCollection(Of Participant)(list)
        End Function
        Private Function GetReservations(meetingId As Guid) As List(Of Reservation)
            Return _repository.Reservations.GetReservations(meetingId).ToList()
        End Function
        Private Function GetAlternatives(meetingId As Guid) As ObservableCollection(Of MeetingAlternative)
            ' Wraps the single meeting id in an array for the multi-meeting query and orders the
            ' alternatives by Day.
            Dim alternatives = _repository.Alternatives.GetMeetingAlternatives({meetingId}).OrderBy(Function(x) x.Day)
            Return New ObservableCollection(Of MeetingAlternative)(alternatives)
        End Function
        Private Function GetVotings(alternativeIds As IEnumerable(Of Guid)) As List(Of AlternativeVoting)
            ' The identity Select changes nothing. The result is only materialized into a List.
            Return _repository.AlternativeVotings.GetAlternativeVotings(alternativeIds).Select(Function(x) x).ToList()
        End Function

        ''' <summary>
        ''' Listeners are removed before the base cleanup runs.
        ''' </summary>
        Public Overrides Sub CleanupPropertyChanged()
            RemoveAllListener()
            MyBase.CleanupPropertyChanged()
        End Sub

    End Class
End Namespace
