#Region "Imports"

Imports Models.MeetingManagement

Imports HumanResourcesEnums

#End Region

Namespace MeetingManagement
''' <summary>
''' Vorgaben für das Erstellen von Kurztermin-Ideen [Premium Feature]
''' </summary>
Public Class QuickMeetingPreset

#Region "Properties"

    ''' <summary>
    ''' LocalId des ratsuchenden Teilnehmers
    ''' </summary>
    Public Property MeetingUID As Guid

    ''' <summary>
    ''' LocalID der Firma des ratsuchenden Teilnehmers
    ''' </summary>
    Public Property CompanyUID As Guid

    ''' <summary>
    ''' Local-Id der Geschäftsstelle
    ''' </summary>
    Public Property BusinessUID As Guid

    ''' <summary>
    ''' Stammdaten des Departments des Ratsuchenden
    ''' </summary>
    Public Property DepartmentUID As Guid

    ''' <summary>
    ''' Eindeutiger Schlüssel der Kategorie
    ''' </summary>
    Public Property CategoryUID As Guid?

    ''' <summary>
    ''' Eindeutiger Schlüssel der Benutzer-Gruppe
    ''' </summary>
    Public Property GroupUID As Guid?

    ''' <summary>
    ''' Titel des Kurztermines, der Bevorzugte Titel
    ''' </summary>
    Public Property Titel As String

#End Region

#Region "Kundentermin"

    ''' <summary>
    ''' Optionale Kunden-Verknüpfung, falls kundenrelevante Kurztermine vorberreitet werden sollen
    ''' </summary>
    Public Property CustomerUID As Guid?

    ''' <summary>
    ''' Optionale Zuordnung einer Adresse
    ''' </summary>
    Public Property CustomerAddressUID As Guid?

    ''' <summary>
    ''' Kundenprojekt-Zuordnung 
    ''' </summary>
    Public Property CustomerProjectUID As Guid?

    ''' <summary>
    ''' Sprint-Zuordnung
    ''' </summary>
    Public Property SprintUID As Guid?

#End Region

#Region "Weitere Details"

    ''' <summary>
    ''' Start-Datum, bei ganztägigen Kurzterminen einfach nur das Datum
    ''' </summary>
    Public Property StartDate As Date

    ''' <summary>
    ''' End-Datum, bei ganztägigen Kurzterminen einfach nur das Datum
    ''' </summary>
    Public Property EndDate As Date

    ''' <summary>
    ''' Typ des Termines, z.B. ein Anwesenheitstermin
    ''' </summary>
    Public Property Type As TerminArten = TerminArten.Anwesenheitstermin

    ''' <summary>
    ''' Teilnehmer-Liste
    ''' </summary>
    Public Property Participants As IEnumerable(Of Guid)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds a new Meeting from the preset. The creator is passed in and is not stored on the
    ''' preset. CreatedAt takes Date.Today, so it has no time of day.
    ''' </summary>
    Public Function NewMeeting(creatorId As Guid) As Meeting
        ' For a Guid, comparing with Nothing means comparing with Guid.Empty. If MeetingUID is
        ' unset, each call gets a fresh Guid, so two calls give two different meetings. If
        ' MeetingUID is set, every call reuses that same key. StartDate and EndDate are copied as
        ' they are, and no check is made that End is not before Begin.
        Return New Meeting With {
            .Begin = StartDate,
            .CreatedAt = Date.Today,
            .BusinessUID = BusinessUID,
            .CategoryUID = CategoryUID,
            .CompanyUID = CompanyUID,
            .CreatorUID = creatorId,
            .CustomerAddressUID = CustomerAddressUID,
            .CustomerProjectUID = CustomerProjectUID,
            .CustomerUID = CustomerUID,
            .DepartmentUID = DepartmentUID,
            .End = EndDate,
            .GroupUID = GroupUID,
            .MeetingUID = If(MeetingUID = Nothing, Guid.NewGuid, MeetingUID),
            .SprintUID = SprintUID,
            .Title = Titel,
            .Type = Type
        }
    End Function

#End Region

End Class
End Namespace
