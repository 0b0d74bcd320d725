' Looks up the meetings that one employment takes part in and returns them as AssignmentMeeting
' objects with their category colour. A context is created from the injected factory for each call
' and is disposed at the end of it. The public method builds the participant filter and passes it
' to GetMeetings, which loads the meeting rows and the colours and combines them in memory.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment

Namespace Assignments
Public Class MeetingsRepository
    Implements IMeetingsRepository

    ''' <summary>
    ''' Called once per repository call, so no context is shared between calls.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        _contextFactory = contextFactory
    End Sub

    Public Function GetEmploymentMeetings(employmentId As Guid) As IList(Of AssignmentMeeting) Implements IMeetingsRepository.GetEmploymentMeetings
        Using sda = _contextFactory()
            sda.SetAsReadOnly()
            ' Opening the connection by hand keeps it open across the several queries GetMeetings
            ' runs inside this Using block.
            sda.Database.Connection.Open()

            ' Distinct drops repeated meeting ids when the employment is listed more than once for
            ' a meeting; t is not run here but is used inside the filter passed on.
            Dim t = sda.TerminTeilnehmerSet.Where(Function(x) x.BeschäftigungUID = employmentId).Select(Function(x) x.TerminUID).Distinct

            Return GetMeetings(sda, Function(x) t.Contains(x.TerminUID))
        End Using
    End Function

    Private Shared Function GetMeetings(context As Entities, query As Expression(Of Func(Of Termine, Boolean))) As List(Of AssignmentMeeting)
        ' Only four columns are projected, and ToList runs the query at this point.
        Dim result = context.TermineSet.Where(query), resultIds = result.Select(Function(meeting) New With {
                                                                                    .TerminUID = meeting.TerminUID,
                                                                                    .KategorieUID = meeting.KategorieUID,
                                                                                    .Titel = meeting.Titel,
                                                                                    .Von = meeting.Von
                                                                                    }).ToList()

        ' Termine category colours are loaded once and matched in memory rather than looked up for
        ' each meeting.
        Dim catColors = context.KategorienSet.Where(Function(cat) cat.Typ = HumanResourcesEnums.KategorieTypen.Termine).Select(Function(cat) New With {
                                                                                .KategorieUID = cat.KategorieUID,
                                                                                .Farbe = cat.Farbe
                                                                            }).ToDictionary(Function(x) x.KategorieUID, Function(x) x.Farbe)

        ' A meeting with no category or an empty Guid gets -1; for example, KategorieUID Nothing
        ' gives CategoryColor -1, while a set id takes the colour stored under that id.
        Return resultIds.Select(Function(meeting) New With {
            .meeting = meeting,
            .catColor = If(meeting.KategorieUID IsNot Nothing AndAlso meeting.KategorieUID <> Guid.Empty, catColors(meeting.KategorieUID.Value), -1)
            }).Select(Function(a) New AssignmentMeeting() With {.CategoryColor = a.catColor, .Id = a.meeting.TerminUID, .Name = a.meeting.Titel, .StartTime = a.meeting.Von}).ToList()
    End Function

End Class
End Namespace
