' Holds one candidate time range for a meeting, with its state and vote tallies, for binding or
' display. Day, EndDate, State and the four counts keep a backing field and call the inherited
' OnPropertyChanged with the property's name, but only when the new value differs from the stored
' one. The remaining properties are auto-implemented and raise nothing when changed.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class MeetingAlternative
    Inherits NotifierObject

    Public Property AlternativeUID As Guid
    Public Property MeetingUID As Guid

    Private _day As Date
    Public Property Day As Date
        Get
            Return _day
        End Get
        Set(value As Date)
            ' Until Day is first set, _day holds Date's default value, so assigning that same
            ' default raises no notification.
            If Not Date.Equals(_day, value) Then
                _day = value
                OnPropertyChanged("Day")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Note, MeetingName and MeetingColor are auto-implemented, so changing them never reaches
    ''' OnPropertyChanged, unlike Day, EndDate and State.
    ''' </summary>
    Public Property Note As String
    Private _endDate As Date
    Public Property EndDate As Date
        Get
            Return _endDate
        End Get
        Set(value As Date)
            If Not Date.Equals(_endDate, value) Then
                _endDate = value
                OnPropertyChanged("EndDate")
            End If
        End Set
    End Property

    Private _state As TerminAlternativenStatus
    Public Property State As TerminAlternativenStatus
        Get
            Return _state
        End Get
        Set(value As TerminAlternativenStatus)
            ' Enum values are compared directly, so reassigning the current state is a no-op with
            ' no notification.
            If _state <> value Then
                _state = value
                OnPropertyChanged("State")
            End If
        End Set
    End Property

    Public Property MeetingName As String
    Public Property MeetingColor As Integer

#Region "Voting information"

    ''' <summary>
    ''' The three vote counts and ParticipantsCount are set independently, and nothing here makes
    ''' the votes add up to the participant count.
    ''' </summary>
    Public Property VotingsOk As Integer
        Get
            Return _votingsOk
        End Get
        Set(value As Integer)
            If _votingsOk <> value Then
                _votingsOk = value
                OnPropertyChanged("VotingsOk")
            End If
        End Set
    End Property
    Private _votingsOk As Integer

    Public Property VotingsMaybe As Integer
        Get
            Return _votingsMaybe
        End Get
        Set(value As Integer)
            If _votingsMaybe <> value Then
                _votingsMaybe = value
                OnPropertyChanged("VotingsMaybe")
            End If
        End Set
    End Property
    Private _votingsMaybe As Integer

    Public Property VotingsNotOk As Integer
        Get
            Return _votingsNotOk
        End Get
        Set(value As Integer)
            If _votingsNotOk <> value Then
                _votingsNotOk = value
                OnPropertyChanged("VotingsNotOk")
            End If
        End Set
    End Property
    Private _votingsNotOk As Integer

    Public Property ParticipantsCount As Integer
        Get
            Return _participantsCount
        End Get
        Set(value As Integer)
            If _participantsCount <> value Then
                _participantsCount = value
                OnPropertyChanged("ParticipantsCount")
            End If
        End Set
    End Property
    Private _participantsCount As Integer

#End Region
End Class
End Namespace
