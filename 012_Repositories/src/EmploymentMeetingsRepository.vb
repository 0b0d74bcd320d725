' Reads and updates employments' participation in meetings. Each public method makes its own
' context from the injected factory, so no state is shared between calls. The shared query builder
' feeds the read method, which adds the employment filter before running the query once.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums

Partial Public Class EmploymentMeetingsRepository
    Implements Models.Solrotro.IEmploymentMeetingsRepository
    ''' <summary>
    ''' Produces a new context per call; each method disposes the context it gets with Using, so the
    ''' factory must hand out a fresh instance every time.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Public Sub New(ContextFactory As Func(Of Entities))
        If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))

        _contextFactory = ContextFactory
    End Sub

    Public Sub SetParticipationState(participantUID As Guid, state As TerminTeilnahmeStatus) Implements Models.Solrotro.IEmploymentMeetingsRepository.SetParticipationState
        Using context = _contextFactory.Invoke()
            context.Database.Connection.Open()
            ' The participant row must exist: FirstOrDefault returns Nothing for an unknown UID,
            ' and setting TeilnahmeStatus on Nothing throws before SaveChanges runs.
            context.TerminTeilnehmerSet.FirstOrDefault(Function(s) s.TerminTeilnehmerUID = participantUID).TeilnahmeStatus = state
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' The employments' participations in meetings that are not cancelled and overlap the interval;
    ''' the query runs when the caller enumerates it.
    ''' </summary>
    Private Shared Function GetEmploymentMeetingParticipations(context As Entities, startDate As Date, endDate As Date) As IQueryable(Of Models.Solrotro.EmploymentMeetingParticipations)
        ' An inclusive overlap test: a meeting is kept when it starts no later than endDate and
        ' ends no earlier than startDate. For example, a meeting from 10:00 to 12:00 matches an
        ' interval from 11:00 to 14:00, and so does one that ends exactly at 11:00. CategoryColor
        ' falls back to 0 for meetings without a category.
        Return context.TerminTeilnehmerSet.Where(Function(x) Not x.Termine.Storno AndAlso x.Termine.Von <= endDate AndAlso x.Termine.Bis >= startDate).
            Select(Function(x) New Models.Solrotro.EmploymentMeetingParticipations With {
                .ParticipantUID = x.TerminTeilnehmerUID, .Function = x.Funktion, .EmploymentUID = x.BeschäftigungUID,
                .EmploymentName = x.ADR_Beschäftigungen.ADR.Rufname, .MeetingUID = x.TerminUID, .MeetingName = x.Termine.Titel,
                .ParticipationState = CType(x.TeilnahmeStatus, TerminTeilnahmeStatus), .MeetingStart = x.Termine.Von, .MeetingEnd = x.Termine.Bis,
                .IsMeetingDateSet = Not x.Termine.TerminIstNochOffen, .MeetingPostCode = x.Termine.PLZ, .MeetingPlace = x.Termine.Ort,
                .MeetingStreet = x.Termine.Strasse, .GroupName = x.Termine.Gruppen.Bezeichnung, .CategoryName = x.Termine.Kategorien.Bezeichnung,
                .CategoryColor = If(x.Termine.Kategorien Is Nothing, 0, x.Termine.Kategorien.Farbe)})
    End Function

    Public Function GetEmploymentMeetingParticipations(employmentUID As Guid, startDate As Date, endDate As Date) As IEnumerable(Of Models.Solrotro.EmploymentMeetingParticipations) Implements Models.Solrotro.IEmploymentMeetingsRepository.GetEmploymentMeetingParticipations
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            context.Database.Connection.Open()
            ' The shared builder returns an IQueryable, so the employment filter becomes part of
            ' the same database query. ToList materializes the rows before the Using block
            ' disposes the context.
            Return GetEmploymentMeetingParticipations(context, startDate, endDate).Where(Function(s) s.EmploymentUID = employmentUID).ToList
        End Using
    End Function

End Class
