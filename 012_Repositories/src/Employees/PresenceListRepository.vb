' Builds the presence list for one day. It loads work-time and plan entries, then adds to each
' entry its message counts, a stamp-out deadline, live hours for entries still open and the IDs of
' correction bookings. GetPresenceList opens one read-only context and hands it to every helper,
' so all queries share one connection that ends when the list is returned. GetEntries must run
' first because its entries supply the employment and time UIDs that the other lookups filter on.
' Each lookup returns a GUID-keyed dictionary that the main loop probes with TryGetValue.
Imports Helper
Imports Lorvator.DataModels.HumanResources
Imports BelneLioModels
Imports System.Data.Entity
Imports Models
Imports Models.Helper
Imports Models.Employees
Imports HumanResourcesEnums
Imports ViewModels

Namespace Employees


    Partial Public Class PresenceListRepository
        Implements IPresenceListRepository

        ''' <summary>
        ''' Invoked once per GetPresenceList call, so each call works on its own context.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        ''' <summary>
        ''' Hours allowed after work start plus break before the stamp-out deadline.
        ''' </summary>
        Private Const MAXIMUM_WORK_HOURS As Integer = 10
        ''' <summary>
        ''' Einsatztyp values a time record must have to count as a correction.
        ''' </summary>
        Private Shared _correctionTimeEntryTypes As Integer() = New Integer() {
            ADREinsatztyp.AdministrativeBuchung
        }
        ''' <summary>
        ''' Only corrections in one of these states are reported.
        ''' </summary>
        Private Shared _correctionStates As Integer() = New Integer() {
            ZeitenStatusEinsatz.KorrekturAngepasstÜbernommen,
            ZeitenStatusEinsatz.KorrekturÜbernommen
        }

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Function GetPresenceList(day As Date, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), getDeleted As Boolean) As IEnumerable(Of PresenceListEntry) Implements IPresenceListRepository.GetPresenceList

            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                ' Opening the connection by hand keeps it open across all the queries below
                ' instead of reopening it per query.
                context.Database.Connection.Open()

                Dim entries = GetEntries(day, businesses, departments, getDeleted, context)
                Dim employmentUIDs As List(Of Guid) = entries.Select(Function(x) x.EmploymentUID).ToList()
                Dim messageCounts = GetMessageCounts(context, employmentUIDs, day)
                Dim stampModels = GetStampModels(context, employmentUIDs)
                Dim corrections = GetCorrections(context, entries)
                ' Reused as ByRef targets for TryGetValue on every pass.
                Dim counts As Integer() = Nothing
                Dim stampModel As FST_Stempelmodelle = Nothing
                For Each Entry As PresenceListEntry In entries
                    ' counts(0) holds the number of qualifying messages and counts(1) how many of
                    ' them have at least one read mark.
                    If messageCounts.TryGetValue(Entry.EmploymentUID, counts) Then
                        Entry.Messages = counts(0)
                        Entry.MessagesRead = counts(1)
                    End If
                    If stampModels.TryGetValue(Entry.EmploymentUID, stampModel) Then
                        ' For an open entry the deadline is start + larger of stored and computed
                        ' break + 10 hours; start 07:00 with a 0.5 h break gives 17:30.
                        If Entry.WorkStart.HasValue AndAlso Not Entry.WorkEnd.HasValue Then
                            Dim hours = Math.Max(Entry.Break, stampModel.BerechnePausendauer(Entry.StampedBreak, Entry.StampedBreakRounded, Entry.PlanBreak, Entry.Break, Entry.WorkHours))
                            Entry.DeadlineStampoutAt = Entry.WorkStart.Value.AddHours(hours).AddHours(MAXIMUM_WORK_HOURS)
                        End If
                    End If
                    ' This must follow the deadline step, because it overwrites WorkHours, which
                    ' that step passes to BerechnePausendauer.
                    If Entry.WorkStart.HasValue AndAlso Not Entry.WorkEnd.HasValue Then
                        ' Started 08:00 and now 11:20 gives 3.33 hours; with a 0.5 h break the net
                        ' value is 2.83.
                        Entry.WorkHours = Math.Round((Date.Now - Entry.WorkStart.Value).TotalHours, 2)
                        Entry.WorkHoursNetto = Entry.WorkHours - Entry.Break
                    End If
                    ' On a miss, CorrectionIds becomes Nothing, because VB copies the ByRef result
                    ' back into the property.
                    If Entry.TimeUID.HasValue Then corrections.TryGetValue(Entry.TimeUID.Value, Entry.CorrectionIds)
                Next
                Return entries
            End Using
        End Function

        Private Function GetEntries(day As Date, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), getDeleted As Boolean, context As Entities) As List(Of PresenceListEntry)


            ' Nothing becomes an empty array, so the queries can always call Contains.
            Dim _businesses = If(businesses, New Guid() {})
            Dim _departments = If(departments, New Guid() {})
            Dim worktimes = GetWorktimes(context, day, _businesses, _departments, getDeleted)
            ' The plan UIDs already referenced by work times are passed on to GetPlans.
            Dim plans = GetPlans(context, day, _businesses, _departments, worktimes.Where(Function(x) x.PlanUID.HasValue).Select(Function(x) x.PlanUID.Value).ToList)

            ' Plans are appended to the work time list itself, after the work times.
            worktimes.AddRange(plans)
            Return worktimes
        End Function

        Private Function GetMessageCounts(context As Entities, employmentUIDs As IEnumerable(Of Guid), day As Date) As Dictionary(Of Guid, Integer())
            Try
                Dim today As Date = day.Date
                ' Only messages whose Typ equals 1 are counted.
                Dim communicationType As Integer = 1
                Dim Result As New Dictionary(Of Guid, Integer())

                ' The group join counts read marks for the same recipient and message. A message
                ' qualifies while active, started, unexpired (no expiry date counts as open), not
                ' done and read fewer times than AnzeigeAnzahl.
                Dim relevantMessages = (From NE In context.NachrichtenempfängerSet
                                        Group Join LV In context.NachrichtenLesevermerkeSet
                                            On NE.EmpfängerBeschäftigungUID Equals LV.BeschäftigungUID _
                                            And NE.NachrichtUID Equals LV.NachrichtUID
                                        Into Gelesen = Count()
                                        Where NE.EmpfängerBeschäftigungUID.HasValue _
                                            AndAlso NE.Nachrichten.Typ = communicationType _
                                            AndAlso NE.Nachrichten.Aktiv _
                                            AndAlso NE.Nachrichten.Start <= today _
                                            AndAlso If(NE.Nachrichten.Ablauf.HasValue, NE.Nachrichten.Ablauf.Value >= today, True) _
                                            AndAlso Gelesen < NE.AnzeigeAnzahl _
                                            AndAlso Not NE.Erledigt _
                                            AndAlso employmentUIDs.Contains(NE.EmpfängerBeschäftigungUID.Value)
                                        Order By NE.Nachrichten.Notify Descending, NE.Nachrichten.Wichtigkeit Descending
                                        Select Empfaenger = NE.EmpfängerBeschäftigungUID.Value, NE.NachrichtUID, Gelesen)

                For Each record In
                    relevantMessages.ToList
                    If Not Result.ContainsKey(record.Empfaenger) Then
                        ' Two zeroed slots: the upper bound is 1.
                        Result.Add(record.Empfaenger, New Integer(1) {})
                    End If

                    Result(record.Empfaenger)(0) += 1
                    If record.Gelesen > 0 Then
                        Result(record.Empfaenger)(1) += 1
                    End If
                Next
                Return Result
            Catch ex As Exception
                ' Any failure yields an empty dictionary, so entries keep their default message
                ' counts.
                Return New Dictionary(Of Guid, Integer())
            End Try
        End Function

        Private Function GetStampModels(context As Entities, employmentUIDs As IEnumerable(Of Guid)) As Dictionary(Of Guid, FST_Stempelmodelle)
            ' Maps each employment UID to its stamp model; ToDictionary throws if a UID occurs
            ' twice.
            Return (From x In context.ADR_BeschäftigungenSet
                Where employmentUIDs.Contains(x.BeschäftigungUID)
                Select BeschäftigungUID = x.BeschäftigungUID, x.FST_Stempelmodelle) _
            .ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x.FST_Stempelmodelle)
        End Function

        Private Function GetCorrections(context As Entities, entries As IEnumerable(Of PresenceListEntry)) As Dictionary(Of Guid, IEnumerable(Of Guid))
            ' Lazy sequence that the query below embeds as a Contains filter.
            Dim timeUIDs = entries.Where(Function(s) s.TimeUID.HasValue).Select(Function(s) s.TimeUID.Value)

            ' A correction is an ADR_Zeiten row whose ParentUID points to an entry's TimeUID; rows
            ' with an empty ParentUID are skipped.
            Dim correctionQuery = From correction In context.ADR_ZeitenSet
                Where _correctionTimeEntryTypes.Contains(correction.Einsatztyp) _
                    AndAlso (correction.ParentUID <> Guid.Empty _
                    AndAlso timeUIDs.Contains(correction.ParentUID)) _
                    AndAlso _correctionStates.Contains(correction.Status)
                Select TimeUID = correction.ParentUID, CorrectionUID = correction.ZeitUID
            Dim corrections = correctionQuery.ToList()
            ' Grouping runs in memory after ToList; time UIDs without corrections get no key.
            Return corrections.GroupBy(
                      Function(s) s.TimeUID).ToDictionary(Function(k) k.Key, Function(v) v.Select(Function(s) s.CorrectionUID))
        End Function


    End Class


End Namespace
