' Describes one Dienstfahrten record: a start and an arrival point, each given by postcode, place,
' street, optional coordinates and an optional typed link, with planned and actual times,
' durations and distances, plus Lohn and Kosten figures. Optional Gruppen, Kategorien and
' Statuswerte records are referenced by nullable keys. Participants hang off the
' DienstfahrtTeilnehmer collection, whose rows carry this record's FahrtUID.
Imports System.ComponentModel.DataAnnotations
Imports Lorvator.HumanResourcesEnums.VertragsEnum
Imports System.ComponentModel.DataAnnotations.Schema


Partial Public Class Dienstfahrten

#Region "Konstruktor"

    ''' <summary>
    ''' Creating the empty set here means a new trip can take participants through Add without a
    ''' null check.
    ''' </summary>
    Public Sub New()
        Me.DienstfahrtTeilnehmer = New HashSet(Of DienstfahrtTeilnehmer)
    End Sub

#End Region

#Region "Properties"

    Public Property FahrtUID As Guid

    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property AutopräsenzStatusUID As Guid?

    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer

    Public Property LinkTyp As Integer
    Public Property LinkUID As Guid

    Public Property StartLinkTyp As Integer
    ''' <summary>
    ''' Unlike LinkUID, the start and arrival link ids are nullable, so a typed link endpoint may
    ''' have no target id.
    ''' </summary>
    Public Property StartLinkUID As Guid?
    Public Property StartPLZ As String
    Public Property StartOrt As String
    Public Property StartStrasse As String
    ''' <summary>
    ''' Planned times are plain DateTime values, so every record has one; the actual times are
    ''' nullable, and Nothing means no actual time is set.
    ''' </summary>
    Public Property StartzeitPlan As DateTime
    Public Property StartzeitIst As DateTime?
    Public Property StartInfo As String

    Public Property AnkunftLinkTyp As Integer
    Public Property AnkunftLinkUID As Guid?
    Public Property AnkunftPLZ As String
    Public Property AnkunftOrt As String
    Public Property AnkunftStrasse As String
    Public Property AnkunftzeitPlan As DateTime
    Public Property AnkunftzeitIst As DateTime?
    Public Property AnkunftInfo As String

    Public Property DauerPlan As Single
    Public Property DauerIst As Single
    Public Property EntfernungPlan As Single
    Public Property EntfernungIst As Single

    Public Property Abrechnungstyp As Integer

    Public Property LohnDauer As Single
    Public Property LohnEntfernung As Single

    Public Property KostenDauer As Single
    Public Property KostenEntfernung As Single

    Public Property AutopräsenzTyp As Integer
    Public Property InKalendarAnzeigen As Integer

    ''' <summary>
    ''' Coordinates are nullable, so a point may carry only the postcode, place and street.
    ''' </summary>
    Public Property StartLatitude As Double?
    Public Property StartLongitude As Double?
    Public Property AnkunftLatitude As Double?
    Public Property AnkunftLongitude As Double?

#End Region

#Region "Navigation"

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Statuswerte As Statuswerte

    Public Overridable Property DienstfahrtTeilnehmer As ICollection(Of DienstfahrtTeilnehmer)

#End Region

End Class
