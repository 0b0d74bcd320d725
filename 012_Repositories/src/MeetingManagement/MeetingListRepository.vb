' Reads meetings from an Entity Framework context and turns them into ListMeeting rows for list
' views. Each public method gets a fresh context from the factory through SetAsReadOnly, builds a
' predicate over Termine and passes it to the shared projection, which runs one query and then
' cuts Day down to its date in memory. The nested filter class builds one predicate per filter
' field, using an always-true expression when a field is unset, and joins them with the AndAlso
' extension. Every result is made into a list before its context is disposed, because the deferred
' queries depend on that context.
Imports System.Data.Entity
Imports System.Linq.Expressions

Imports ExtensionMethods
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources

Namespace MeetingManagement
    <RepositoryComponent>
    Partial Public Class MeetingListRepository
        Implements IMeetingListRepository

        ''' <summary>
        ''' Called once per public call, so each call opens and disposes its own context and no
        ''' context is shared between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)


        Public Sub New(contextFactory As Func(Of Entities))
            ' Checked here so that a missing factory fails at construction rather than at the
            ' first query.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub


        Public Function GetMeetings(filter As MeetingListFilter) As IEnumerable(Of ListMeeting) Implements IMeetingListRepository.GetMeetings
            ' A null filter is replaced by a new default filter instead of failing inside the
            ' filter builders.
            If filter Is Nothing Then filter = New MeetingListFilter()
            Dim meetings As IEnumerable(Of ListMeeting)
            Using context = _contextFactory().SetAsReadOnly()
                ' The predicate can embed subqueries from this same context (employment and
                ' archived filters), so it must be built and run inside this Using block.
                Dim query = MeetingListFilterQueries.GetMeetingListFilterQuery(context, filter)

                meetings = GetListMeetings(context, query).ToList()
            End Using
            Return meetings
        End Function

        Public Function GetCurrentEmploymentMeetings(employmentId As Guid) As IEnumerable(Of ListMeeting) Implements IMeetingListRepository.GetCurrentEmploymentMeetings
            Dim meetings As IEnumerable(Of ListMeeting)
            Using context = _contextFactory().SetAsReadOnly()
                ' Stays an IQueryable and is composed into the main query as a subquery, so it is
                ' not run on its own.
                Dim currentMeetingIds = context.TerminTeilnehmerSet.
                                                Where(Function(x) x.BeschäftigungUID = employmentId).
                                                Select(Function(x) x.TerminUID).Distinct()
                Dim now = Date.Today
                ' TruncateTime compares only the date part of Von with today in SQL; a meeting
                ' starting at 09:30 today matches, one starting yesterday at 23:00 does not.
                ' Meetings whose day is still open and meetings flagged Storno are excluded.
                Dim tempQuery = GetListMeetings(context, Function(s) Not s.TerminIstNochOffen AndAlso System.Data.Entity.DbFunctions.TruncateTime(s.Von).Value = now AndAlso currentMeetingIds.Contains(s.TerminUID) AndAlso Not s.Storno)

                ' This OrderBy runs in memory over the already materialized list and is stable.
                meetings = tempQuery.OrderBy(Function(s) s.Day).ToList()
            End Using
            Return meetings
        End Function

        Public Function GetCustomerContactMeetings(contactId As Guid) As IList(Of ListMeeting) Implements IMeetingListRepository.GetCustomerContactMeetings
            ' Goes through the private overload that opens its own context; a meeting matches when
            ' any of its customer participants has this contact id.
            Return GetListMeetings(Function(x) x.TerminKundenTeilnehmer.Where(Function(part) part.AnsprechpartnerUID = contactId).Count() > 0)
        End Function

        Public Function GetMeeting(meetingId As Guid) As ListMeeting Implements IMeetingListRepository.GetMeeting
            Dim meeting As ListMeeting
            Using context = _contextFactory().SetAsReadOnly()
                ' Nothing when no meeting has this id.
                meeting = GetListMeetings(context, Function(s) s.TerminUID = meetingId).FirstOrDefault()
            End Using
            Return meeting
        End Function

        ''' <summary>
        ''' Opens and disposes its own context for callers that do not already hold one, then
        ''' delegates to the shared projection.
        ''' </summary>
        Private Function GetListMeetings(query As Expression(Of Func(Of Termine, Boolean))) As List(Of ListMeeting)
            Dim meetings As List(Of ListMeeting)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                meetings = GetListMeetings(context, query).ToList()
            End Using
            Return meetings
        End Function

        ''' <summary>
        ''' The meetings the query selects, with the names and colors of their factory, department,
        ''' category, group and state; the day is cut from the start in memory.
        ''' </summary>
        Private Shared Function GetListMeetings(context As Entities, query As Expression(Of Func(Of Termine, Boolean))) As List(Of ListMeeting)
            ' The whole projection runs as one SQL query. Factory, department, category and group
            ' can be missing; their names then come back as Nothing, while colors and sort ids
            ' fall back to 0. The state is looked up by StatusUID, so a meeting without a matching
            ' state gets color 0 and internal value 0 cast to the enum. Participant and task
            ' counts are computed in SQL.
            Dim meetings = (From m In context.TermineSet.Where(query)
                   Let state = context.StatuswerteSet.FirstOrDefault(Function(st) st.StatusUID = m.StatusUID)
                   Select New ListMeeting With {
                       .MeetingUID = m.TerminUID, .Title = m.Titel, .Day = m.Von, .IsDayNotFix = m.TerminIstNochOffen,
                       .StartTime = m.Von, .EndTime = m.Bis, .PostCode = m.PLZ, .Street = m.Strasse, .City = m.Ort,
                       .FactoryShortName = m.FST_Betriebe.Kürzel, .FactoryColor = If(m.FST_Betriebe Is Nothing, 0, m.FST_Betriebe.Farbe),
                       .DepartmentShortName = m.FST_Abteilungen.Kürzel, .DepartmentColor = If(m.FST_Abteilungen Is Nothing, 0, m.FST_Abteilungen.Farbe),
                       .CategoryUID = m.KategorieUID, .CategoryName = m.Kategorien.Bezeichnung, .CategoryShortName = m.Kategorien.Kürzel,
                       .CategoryColor = If(m.Kategorien Is Nothing, 0, m.Kategorien.Farbe), .CategorySortId = If(m.Kategorien Is Nothing, 0, m.Kategorien.SortId),
                       .GroupUID = m.GruppeUID, .GroupName = m.Gruppen.Bezeichnung, .GroupShortName = m.Gruppen.Kürzel,
                       .GroupColor = If(m.Gruppen Is Nothing, 0, m.Gruppen.Farbe), .GroupSortId = If(m.Gruppen Is Nothing, 0, m.Gruppen.SortId),
                       .StateUID = m.StatusUID, .StateShortName = state.Kürzel, .StateColor = If(state Is Nothing, 0, state.Farbe),
                       .StateInternal = CType(If(state Is Nothing, 0, state.InternerWert), HumanResourcesEnums.TerminStatusInternals),
                       .NumberOfParticipants = m.TerminTeilnehmer.Count(), .NumberOfTasks = m.TerminTasks.Count()}).ToList()
            ' Day was filled from Von with its time; here it is set to midnight, so a start of
            ' 14:30 gives Day at 00:00 of that date while StartTime keeps 14:30.
            meetings.ForEach(Sub(l) l.Day = l.Day.Date)
            Return meetings
        End Function

        Public Class MeetingListFilterQueries

            ''' <summary>
            ''' Combining with this always-true predicate leaves the other conditions unchanged, so
            ''' unset filter fields add no restriction.
            ''' </summary>
            Private Shared Property EmptyQuery As Expression(Of Func(Of Termine, Boolean)) = Function(s) True

            Public Shared Function GetMeetingListFilterQuery(context As Entities, filter As MeetingListFilter) As Expression(Of Func(Of Termine, Boolean))
                Dim dateQuery = GetDateFilterQuery(filter.StartDate, filter.EndDate)
                Dim categoryGroupQuery = GetCategoryGroupFilterQuery(filter.Categories, filter.Groups)
                Dim stateQuery = GetStateFilterQuery(filter.States)
                Dim assignmentsQuery = GetAssignmentsFilterQuery(filter.SprintUID, filter.CustomerProjectUID)
                Dim employmentQuery = GetEmploymentFilterQuery(context, filter.EmploymentID)
                Dim archivedQuery = GetArchivedFilterQuery(context, filter.GetArchived)
                Return dateQuery.AndAlso(categoryGroupQuery).AndAlso(stateQuery).AndAlso(assignmentsQuery).AndAlso(employmentQuery).AndAlso(archivedQuery)
            End Function

            Private Shared Function GetDateFilterQuery(startDate As Date?, endDate As Date?) As Expression(Of Func(Of Termine, Boolean))
                If Not startDate.HasValue AndAlso Not endDate.HasValue Then Return EmptyQuery
                ' The range must contain the whole meeting: with a window from 08:00 to 18:00, a
                ' meeting from 17:00 to 19:00 is excluded because Bis is past the end. Either
                ' bound alone filters one side only.
                Return Function(s) (Not startDate.HasValue OrElse startDate.Value <= s.Von) AndAlso (Not endDate.HasValue OrElse endDate.Value >= s.Bis)
            End Function

            Private Shared Function GetCategoryGroupFilterQuery(categories As IEnumerable(Of Guid), groups As IEnumerable(Of Guid)) As Expression(Of Func(Of Termine, Boolean))
                ' Both null and empty lists mean no filtering on that field.
                Dim filterCategories = categories IsNot Nothing AndAlso categories.Count() > 0
                Dim filterGroups = groups IsNot Nothing AndAlso groups.Count() > 0
                If Not filterCategories AndAlso Not filterGroups Then Return EmptyQuery
                ' A missing category or group is mapped to Guid.Empty, so such meetings match only
                ' when the list holds Guid.Empty; the category and group conditions must both
                ' hold.
                Return Function(s) (Not filterCategories OrElse categories.Contains(If(s.KategorieUID, Guid.Empty))) AndAlso (Not filterGroups OrElse groups.Contains(If(s.GruppeUID, Guid.Empty)))
            End Function

            Private Shared Function GetStateFilterQuery(states As IEnumerable(Of Guid)) As Expression(Of Func(Of Termine, Boolean))
                If states Is Nothing OrElse states.Count() = 0 Then Return EmptyQuery
                ' Meetings without a status are treated as Guid.Empty in the same way.
                Return Function(s) states.Contains(If(s.StatusUID, Guid.Empty))
            End Function

            Private Shared Function GetAssignmentsFilterQuery(sprintId As Guid?, customerProjectId As Guid?) As Expression(Of Func(Of Termine, Boolean))
                If Not sprintId.HasValue AndAlso Not customerProjectId.HasValue Then Return EmptyQuery
                ' When a sprint or customer project is given, meetings with no value in that field
                ' are excluded.
                Return Function(s) (Not sprintId.HasValue OrElse s.SprintUID.HasValue AndAlso s.SprintUID.Value = sprintId.Value) AndAlso (Not customerProjectId.HasValue OrElse s.KundenprojektUID.HasValue AndAlso s.KundenprojektUID.Value = customerProjectId.Value)
            End Function

            Private Shared Function GetEmploymentFilterQuery(context As Entities, employmentId As Guid?) As Expression(Of Func(Of Termine, Boolean))
                If Not employmentId.HasValue Then Return EmptyQuery
                ' The nullable comparison gives Nothing when either side is Nothing; If turns that
                ' into False so such rows are dropped.
                Dim currentMeetingIds = context.TerminTeilnehmerSet.Where(Function(x) If(x.BeschäftigungUID = employmentId, False)).Select(Function(x) x.TerminUID).Distinct()
                Return Function(s) currentMeetingIds.Contains(s.TerminUID)
            End Function

            Private Shared Function GetArchivedFilterQuery(context As Entities, getArchived As Boolean?) As Expression(Of Func(Of Termine, Boolean))
                ' Only an explicit False hides archived meetings; Nothing or True returns them
                ' all.
                If Not getArchived.HasValue OrElse getArchived.Value Then Return EmptyQuery
                ' Collects the ids of meeting states whose internal value is Archiv, as a subquery
                ' of the same context.
                Dim archivedTypes = context.StatuswerteSet.Where(Function(state) state.Typ = HumanResourcesEnums.StatuswerteTypen.Termin AndAlso state.InternerWert = HumanResourcesEnums.TerminStatusInternals.Archiv).Select(Function(state) state.StatusUID)
                ' Meetings with no status are kept, since they cannot carry an archived state.
                Return Function(s) s.StatusUID Is Nothing OrElse Not archivedTypes.Contains(s.StatusUID.Value)
            End Function

        End Class

    End Class
End Namespace
