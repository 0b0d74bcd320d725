Imports System.ComponentModel
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Common.Collections
Imports Models.MeetingManagement

Namespace MeetingManagement

    ''' <summary>
    ''' The agenda of the selected meeting (its tops, the selected top and its state), the meeting
    ''' presets for a new meeting, the save and the handlers the constructor attaches.
    ''' </summary>
    Partial Public Class MeetingCenterViewModel
        Inherits AutoSaveViewModelBase
        Implements MeetingAlternativesViewModel.IAlternativesMessages

#Region "Tops"

        Public Property Tops As ObservableCollection(Of MeetingTop)
            Get
                Return _tops
            End Get
            Private Set(value As ObservableCollection(Of MeetingTop))
                _tops = value
                OnPropertyChanged(NameOf(Tops))
                SelectedTop = _tops?.FirstOrDefault()
            End Set
        End Property

        ''' <summary>
        ''' The agenda protocols follow the selected top.
        ''' </summary>
        Public Property SelectedTop As MeetingTop
            Get
                Return _selectedTop
            End Get
            Set(value As MeetingTop)
                If Object.Equals(_selectedTop, value) Then Return
                _selectedTop = value
                OnPropertyChanged(NameOf(SelectedTop))
                OnPropertyChanged(NameOf(TopState))
                RaiseEvent SelectTop(Me, value)
                TryLoadProtocols()
            End Set
        End Property

        Public Property TopState As TerminAgendaStatus
            Get
                Return If(_selectedTop?.State, TerminAgendaStatus.Normal)
            End Get
            Set(value As TerminAgendaStatus)
                If _selectedTop Is Nothing OrElse _selectedTop.State = value Then Return
                _selectedTop.State = value
                _repository.Tops.MarkAsChanged(_selectedTop)
                OnPropertyChanged(NameOf(TopState))
                HasChanges = True
                OnSaveChanges()
            End Set
        End Property

        Public Property AgendaStates As List(Of NameValuePair(Of TerminAgendaStatus))
            Get
                Return _agendaStates
            End Get
            Private Set(value As List(Of NameValuePair(Of TerminAgendaStatus)))
                _agendaStates = value
                OnPropertyChanged(NameOf(AgendaStates))
            End Set
        End Property

        ''' <summary>
        ''' Deletes the top with all tops below it from the repository and returns them.
        ''' </summary>
        Private Function DeleteTop(top As MeetingTop) As List(Of MeetingTop)
            Dim deleted As New List(Of MeetingTop) From {top}
            Dim index = 0
            While index < deleted.Count
                Dim parentUID = deleted(index).TopUID
                deleted.AddRange(_tops.Where(Function(t) t.ParentUID = parentUID))
                index += 1
            End While
            For Each item In deleted
                _repository.Tops.Delete(item)
            Next
            Return deleted
        End Function

#End Region

#Region "Meeting"

        ''' <summary>
        ''' A preset given from outside; without one the meeting is created from the link the
        ''' meetings were loaded for (GetCurrentMeetingPreset).
        ''' </summary>
        Public Property MeetingPreset As QuickMeetingPreset
            Get
                Return _MeetingPreset
            End Get
            Set(value As QuickMeetingPreset)
                _MeetingPreset = value
                OnPropertyChanged(NameOf(MeetingPreset))
            End Set
        End Property

        Public ReadOnly Property CanCreateMeeting As Boolean
            Get
                Return _createMeetingCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Meetings loaded for a customer project or a sprint get a new meeting of that project
        ''' or sprint, from the next full hour for one hour; otherwise there is no preset.
        ''' </summary>
        Private Function GetCurrentMeetingPreset() As QuickMeetingPreset
            If Not _hasLinks OrElse _linkTyp = MeetingLinkTyps.Team OrElse _linkTyp = MeetingLinkTyps.None Then Return Nothing
            Dim start = Date.Today.AddHours(Date.Now.Hour + 1)
            Return New QuickMeetingPreset With {
                .CustomerProjectUID = If(_linkTyp = MeetingLinkTyps.CustomerProject, _linkUID, CType(Nothing, Guid?)),
                .SprintUID = If(_linkTyp = MeetingLinkTyps.Sprint, _linkUID, CType(Nothing, Guid?)),
                .StartDate = start,
                .EndDate = start.AddHours(1)}
        End Function

        Public ReadOnly Property FilterUntil As Date
            Get
                Return MeetingList.FilterUntil
            End Get
        End Property

        Public ReadOnly Property CanSetCategoryAndGroup As Boolean
            Get
                Return _meeting IsNot Nothing AndAlso _selectCategoryGroupCommand IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanShowFeeds As Boolean
            Get
                Return _meeting IsNot Nothing AndAlso _showFeedsCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Takes the alternative's dates over as the meeting's begin and end.
        ''' </summary>
        Public Sub TakeOverAlternative(alternative As MeetingAlternative) Implements MeetingAlternativesViewModel.IAlternativesMessages.TakeOverAlternative
            If alternative Is Nothing OrElse _meeting Is Nothing Then Return
            MeetingStart = alternative.Day
            MeetingEnd = alternative.EndDate
        End Sub

        Private Sub SaveData()
            _repository.SaveChanges()
        End Sub

#End Region

#Region "Handlers"

        Private Sub ProtocolsViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = NameOf(HasChanges) AndAlso ProtocolsViewModel.HasChanges Then HasChanges = True
        End Sub

        Private Sub RemoveAllListener()
            RemoveHandler MeetingList.SelectedMeetingChanged, AddressOf HandleSelectedMeetingChanged
            RemoveHandler ProtocolsViewModel.PropertyChanged, AddressOf ProtocolsViewModel_PropertyChanged
        End Sub

#End Region

    End Class

End Namespace
