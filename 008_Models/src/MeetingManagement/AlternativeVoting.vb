#Region "Imports"

Imports Models.MeetingManagement

Imports ExtensionMethods


#End Region

Namespace MeetingManagement
''' <summary>
''' Abbildungs-Objekt für die Ja/Nein Stimmbereinigung bei alternativen Terminen [Personal Data]
''' 
''' *21.02.2022:* Neue Eigenschaften, Anzeige als UseControl und mit klickbarer Antwortmöglichkeit
''' </summary>
Public Class AlternativeVoting
    Inherits NotifierObject

#Region "Properties"

    ''' <summary>
    ''' Eindeutiger Schlüssel der Stimme.
    ''' </summary>
    Public Property VotingUID As Guid

#End Region

#Region "Gewählte Alternative"

    ''' <summary>
    ''' Eindeutiger Schlssel der alternativen Terminzuordnung
    ''' </summary>
    Public Property AlternativeUID As Guid

    ''' <summary>
    ''' Trifft der Benutzer die Teilnahme zu oder lehnt dieser ab
    ''' </summary>
    Public Property Voting As HumanResourcesEnums.TerminAlternativeVoting

    Private _note As String

    ''' <summary>
    ''' Hinweis, der mit der Wahl und der Alternative abgegeben wurde
    ''' </summary>
    Public Property Note() As String
        Get
            Return _note
        End Get
        Set(ByVal value As String)
            ' Object.Equals accepts Nothing on either side. Setting Nothing over Nothing, or an
            ' equal string, raises no event.
            If Object.Equals(_note, value) = False Then
                _note = value
                OnPropertyChanged("Note")
            End If
        End Set
    End Property

#End Region

#Region "Teilnehmer-Zuordnung"

    ''' <summary>
    ''' Nur der Teilnehmer, der die Stimmabgabe durchführt. 
    ''' Damit man prüfen kann, ob der Teilnehmer schon seine 
    ''' Stimme abgegeben hat (read only)
    ''' </summary>
    Public Property EmploymentUID As Guid

#End Region

#Region "Display Properties"

    ''' <summary>
    ''' Bild des Einsatzes des Teilnehmers mit Zuordnung
    ''' </summary>
    Public Property EmployeeFoto As Byte()

    ''' <summary>
    ''' Nickname des Einsatzes
    ''' </summary>
    Public Property EmployeeNickname As String

#End Region

#Region "Methods"

    ''' <summary>
    ''' Copies every field from voting onto this instance, so voting must not be Nothing. Only Note
    ''' raises a change notification here. The other properties are auto-properties and change
    ''' silently.
    ''' </summary>
    Public Sub CopyFrom(voting As AlternativeVoting)

        With voting

            Me.VotingUID = .VotingUID
            Me.AlternativeUID = .AlternativeUID
            Me.Voting = .Voting
            Me.Note = .Note

            Me.EmploymentUID = .EmploymentUID

            ' Arrays are reference types, so both objects share one byte array. A change to its
            ' contents shows up in both.
            Me.EmployeeFoto = .EmployeeFoto
            Me.EmployeeNickname = .EmployeeNickname

        End With

    End Sub

#End Region

End Class
End Namespace
