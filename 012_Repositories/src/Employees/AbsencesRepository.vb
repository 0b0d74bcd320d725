' Writes and reads employee absence records through Entity Framework contexts made by an injected
' factory. A request asks the holiday repository for the employment's holidays in its range and
' lets the request turn them into days. Each of those days then becomes one record in the
' requested state, and all of them share a new group id. All reads go through one shared
' projection into Absence models, which the public overloads filter and materialize. Each public
' method creates its own context and disposes it before returning.
Imports Repositories.Common
Imports Lorvator.DataModels
Imports Models.Employees
Imports Models.Common
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports System.Data.Entity

Namespace Employees
    Public Class AbsencesRepository
        Implements IAbsencesRepository

        ''' <summary>
        ''' Called once per public operation, so each operation works on a fresh context that it
        ''' disposes itself.
        ''' </summary>
        Private _contextFactory As Func(Of HumanResources.Entities)

        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            ' Failing here at construction is better than a NullReferenceException on the first
            ' repository call.
            If (contextFactory Is Nothing) Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
        End Sub

        Public Sub Request(request As AbsenceRequest) Implements IAbsencesRepository.Request
            Using context = _contextFactory().SetAsReadOnly()
                ' Opening the connection explicitly keeps it open for the whole Using block, so
                ' the holiday query and the save share one connection.
                context.Database.Connection.Open()
                RequestAbsences(context, request)
                ' RequestAbsences only adds entities to the set; nothing reaches the database
                ' until this call.
                context.SaveChanges()
            End Using
        End Sub

        Private Sub RequestAbsences(context As HumanResources.Entities, request As AbsenceRequest)
            Dim specialDays = GetSpecialDays(context, request)
            Dim days = request.GetDays(specialDays)
            ' Created once, so every day of the request carries the same group id, while each
            ' record still gets its own FehlzeitUID.
            Dim absenceGroup = Guid.NewGuid
            ' Select is lazy; AddRange enumerates it, and that is when Guid.NewGuid runs for each
            ' record. Both time account factors take the reason's factor from the request, and
            ' each record is dated today as its request date.
            Dim records = days.Select(Function(day) New HumanResources.ADR_Fehlzeiten With {
                .Angefragt = Date.Today,
                .AngefragtNotiz = request.Note,
                .AngefragtProgramm = 8000,
                .BeschäftigungUID = request.EmploymentId,
                .FehlgrundUID = request.AbsenceReasonId,
                .FehlzeitGruppeUID = absenceGroup,
                .FehlzeitUID = Guid.NewGuid,
                .StartDatum = day,
                .StartZeit = day.TimeOfDay,
                .Status = FehlzeitenStatus.Angefragt,
                .ZeitkontofaktorEnde = request.AbsenceReasonTimeAccountFactor,
                .ZeitkontofaktorStart = request.AbsenceReasonTimeAccountFactor
            })
            context.ADR_FehlzeitenSet.AddRange(records)
        End Sub

        Private Function GetSpecialDays(context As HumanResources.Entities, request As AbsenceRequest) As IEnumerable(Of Holiday)
            ' Built on the same factory, but it is handed the current context, so its query runs
            ' on the open connection.
            Dim holidaysRepo = New HolidaysRepository(_contextFactory)
            Return holidaysRepo.GetEmploymentHolidays(context, request.EmploymentId, request.From, request.Until)
        End Function

        Public Function GetAbsence(absenceUID As Guid) As Absence Implements Models.Employees.IAbsencesRepository.GetAbsence
            Using context = _contextFactory()
                ' The query runs inside the Using block, so the result is materialized before the
                ' context is disposed. It returns Nothing when no record has that id.
                Return GetAbsences(context).Where(Function(absence) absence.AbsenceUID = absenceUID).FirstOrDefault
            End Using
        End Function

        Public Function GetAbsences(employmentIds As IEnumerable(Of Guid),
                                    intervalStart As Date,
                                    intervalEnd As Date,
                                    Optional states As IEnumerable(Of FehlzeitenStatus) = Nothing,
                                    Optional types As IEnumerable(Of FehlgrundTyp) = Nothing
                                    ) As IEnumerable(Of Absence) Implements IAbsencesRepository.GetAbsences
            ' A null list returns an empty array without creating a context.
            If employmentIds Is Nothing Then Return New Absence() {}
            Using context = _contextFactory()
                ' The shared overload returns a list that is already materialized, so the result
                ' stays usable after the context is disposed.
                Return GetAbsences(context, employmentIds, intervalStart, intervalEnd, states, types)
            End Using
        End Function

        Public Shared Function GetAbsences(
                context As HumanResources.Entities,
                employmentIds As IEnumerable(Of Guid),
                intervalStart As Date,
                intervalEnd As Date,
                Optional states As IEnumerable(Of FehlzeitenStatus) = Nothing,
                Optional types As IEnumerable(Of FehlgrundTyp) = Nothing
                ) As IEnumerable(Of Absence)

            If employmentIds Is Nothing Then Return New Absence() {}
            ' A null filter, or one that holds Alle, means no filtering, but an empty one matches
            ' nothing. For example, states Nothing returns every state, while an empty array
            ' returns no rows.
            Dim filterByStates = states IsNot Nothing AndAlso Not states.Contains(FehlzeitenStatus.Alle)
            ' The filters are copied into lists so that Contains in the query can be translated to
            ' SQL.
            Dim statesFilter = If(states, New FehlzeitenStatus() {}).ToList
            Dim filterByTypes = types IsNot Nothing
            Dim typesFilter = If(types, New FehlgrundTyp() {}).ToList
            ' Both interval ends are inclusive and compare full Date values. For example, with
            ' intervalEnd at 31 March 00:00, a Day of 31 March 08:00 is excluded.
            Return GetAbsences(context).
                Where(Function(x) employmentIds.Contains(x.EmploymentUID) AndAlso
                                   (Not filterByStates OrElse statesFilter.Contains(x.State)) AndAlso
                                   (Not filterByTypes OrElse typesFilter.Contains(x.ReasonType)) AndAlso
                                   x.Day >= intervalStart AndAlso
                                   x.Day <= intervalEnd).
                ToList
        End Function

        ''' <summary>
        ''' Each absence day with its reason; the query runs when the caller enumerates it.
        ''' </summary>
        Private Shared Function GetAbsences(context As HumanResources.Entities) As IQueryable(Of Absence)
            ' The employment name and the reason fields are read through navigation properties
            ' inside the query, and Status and Typ are cast to their enums. The time account
            ' factor comes from the record's start factor, not from the reason.
            Return context.ADR_FehlzeitenSet.Select(Function(x) New Absence With {
                .AbsenceUID = x.FehlzeitUID,
                .EmploymentUID = x.BeschäftigungUID,
                .EmploymentName = x.ADR_Beschäftigungen.ADR.Rufname,
                .Day = x.StartDatum,
                .State = CType(x.Status, FehlzeitenStatus),
                .ReasonUID = x.FehlgrundUID,
                .ReasonAbsenceDays = x.FST_Fehlgründe.Fehltag,
                .ReasonColor = x.FST_Fehlgründe.Farbe,
                .ReasonShortname = x.FST_Fehlgründe.Kürzel,
                .ReasonName = x.FST_Fehlgründe.Bezeichnung,
                .ReasonTimeAccountsFactor = x.ZeitkontofaktorStart,
                .ReasonType = CType(x.FST_Fehlgründe.Typ, FehlgrundTyp),
                .RequestAt = x.Angefragt,
                .RequestNote = x.AngefragtNotiz,
                .StateSetAt = x.AbgelehntGenehmigt,
                .StateNote = x.Statusnotiz,
                .GroupUID = x.FehlzeitGruppeUID})
        End Function

        ''' <summary>
        ''' Reasons whose Typ is not in types are left out, and the list is built before the context
        ''' is disposed.
        ''' </summary>
        Public Function GetReasons(types As IEnumerable(Of FehlgrundTyp)) As IEnumerable(Of AbsenceReason) Implements IAbsencesRepository.GetReasons
            Using context = _contextFactory().SetAsReadOnly()
                context.Database.Connection.Open()
                Return GetReasons(context).Where(Function(s) types.Contains(s.Typ)).ToList
            End Using
        End Function

        Private Function GetReasons(context As HumanResources.Entities) As IQueryable(Of AbsenceReason)
            ' Reasons flagged Storno are excluded. Because an IQueryable is returned, the caller's
            ' type filter composes into the same SQL query.
            Return context.FST_FehlgründeSet.
                Where(Function(reason) Not reason.Storno).
                Select(Function(reason) New AbsenceReason With {
                    .Color = reason.Farbe,
                    .Name = reason.Bezeichnung,
                    .ReasonId = reason.FehlgrundUID,
                    .Shortname = reason.Kürzel,
                    .TimeAccountsFactor = reason.Zeitkontofaktor,
                    .Typ = reason.Typ,
                    .SortId = reason.SortId,
                    .AbsenceDays = reason.Fehltag
                })
        End Function

    End Class
End Namespace
