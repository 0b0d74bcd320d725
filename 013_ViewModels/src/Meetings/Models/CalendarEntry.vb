' Turns three kinds of source record (a listed meeting, one of its alternatives, or a service
' trip) into one calendar item shape. Each shared Create method forwards to the constructor with
' the same parameters. CalendarMeetingType records which source filled the entry. Id identifies
' the entry itself, and MeetingId links it back to the meeting or link it belongs to.
Imports Models.MeetingManagement
Imports Models.ServiceTrips

Namespace Meetings.Models

  Public Class CalendarEntry

#Region "Properties"

    Public Property Id As Guid

    Public Property MeetingId As Guid

    Public Property StartDate As Date

    Public Property EndDate As Date

    Public Property Title As String

    Public Property CalendarMeetingType As Type

    Public Property Color As Integer

    Public Property StateUID As Guid?

    Public Property CategoryUID As Guid?

#End Region

#Region "Factory Methods"

    Public Shared Function Create(listMeeting As ListMeeting) As CalendarEntry

      Return New CalendarEntry(listMeeting)

    End Function

    Public Shared Function Create(listMeeting As ListMeeting, alternative As MeetingAlternative) As CalendarEntry

      Return New CalendarEntry(listMeeting, alternative)

    End Function

    Public Shared Function Create(serviceTrip As ServiceTrip) As CalendarEntry

      Return New CalendarEntry(serviceTrip)

    End Function

#End Region

#Region "Constructors"

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Id and MeetingId both take MeetingUID, so a meeting and its alternatives share MeetingId but
    ''' differ in Id.
    ''' </summary>
    Public Sub New(listMeeting As ListMeeting)

      With listMeeting

        Me.Id = .MeetingUID
        Me.MeetingId = .MeetingUID
        Me.StartDate = .StartTime
        Me.EndDate = .EndTime
        Me.Title = .Title
        Me.CalendarMeetingType = Type.Meeting
        Me.Color = .GroupColor
        Me.StateUID = .StateUID
        Me.CategoryUID = .CategoryUID

      End With

    End Sub

    ''' <summary>
    ''' Identity and times come from the alternative, while title and color come from the parent
    ''' meeting; StateUID and CategoryUID stay Nothing.
    ''' </summary>
    Public Sub New(listMeeting As ListMeeting, alternative As MeetingAlternative)

      With alternative

        Me.Id = .AlternativeUID
        Me.MeetingId = .MeetingUID
        Me.StartDate = .Day
        Me.EndDate = .EndDate
        Me.Title = listMeeting.Title
        Me.CalendarMeetingType = Type.MeetingAlternative
        Me.Color = listMeeting.GroupColor

      End With

    End Sub

    ''' <summary>
    ''' Planned times are used, MeetingId holds LinkUID, and StateUID and CategoryUID stay Nothing.
    ''' </summary>
    Public Sub New(serviceTrip As ServiceTrip)

      With serviceTrip

        Me.Id = .TripUID
        Me.MeetingId = .LinkUID
        Me.StartDate = .StartTimePlan
        Me.EndDate = .DestinationTimePlan
        Me.Title = .Name
        Me.Color = .Color
        Me.CalendarMeetingType = Type.ServiceTrip
      End With

    End Sub

#End Region

    Public Enum Type
      Meeting
      MeetingAlternative
      ServiceTrip
    End Enum

  End Class

End Namespace
