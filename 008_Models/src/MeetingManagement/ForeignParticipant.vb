Namespace MeetingManagement
''' <summary>
''' A participant from outside the employee records, tied to one meeting through MeetingUID.
''' Function is a reserved word in Visual Basic, so that property name is bracketed. CustomerId is
''' an Integer and stays 0 when unset. The optional contact fields stay Nothing unless they are
''' filled.
''' </summary>
Public Class ForeignParticipant

#Region "Properties"

    ''' <summary>
    ''' Eindeutiger Schlüssel des Fremdteilnehmers
    ''' </summary>
    Public Property ParticipantUID As Guid

    ''' <summary>
    ''' Ursprüngliche Termin-Zuordnung
    ''' </summary>
    Public Property MeetingUID As Guid

    ''' <summary>
    ''' ID einfache, session-übergreifende ID, Verknüpfungsschlüssel
    ''' </summary>
    Public Property CustomerId As Integer

    ''' <summary>
    ''' Optionale E-Mail-Adresse des Fremdteilnehmers
    ''' </summary>
    Public Property Email As String

    ''' <summary>
    ''' optionaler Vorname
    ''' </summary>
    Public Property FirstName As String

    ''' <summary>
    ''' Optionale Funktion im Unternehmen, Bezeichnung der Rolle in der Besprechung 
    ''' </summary>
    Public Property [Function] As String

    ''' <summary>
    ''' optionaler Nachname
    ''' </summary>
    Public Property LastName As String


    ''' <summary>
    ''' Optionaler Hinweis, rechte Hand, Assistenz, Steuerberater, Rechtsanwalt etc.
    ''' </summary>
    Public Property Note As String

    ''' <summary>
    ''' Status der Teilnahme, abgelehnt, zugesagt etc.
    ''' </summary>
    Public Property State As HumanResourcesEnums.TerminTeilnahmeStatus

    ''' <summary>
    ''' Optionale Rufnummer der Geschäftsstelle
    ''' </summary>
    Public Property TelefoneBusiness As String

    ''' <summary>
    ''' Optionale Mobile Rufnummer
    ''' </summary>
    Public Property TelefoneMobile As String

    ''' <summary>
    ''' Optionale Rufnummer des privaten Telefons
    ''' </summary>
    Public Property TelefonePrivate As String

    ''' <summary>
    ''' Typ des Teilnehmers, für weitere Abstimmungsrechte
    ''' </summary>
    Public Property Type As HumanResourcesEnums.TeilnehmerTypen

#End Region

End Class
End Namespace
