' Records work times and their breaks as rows of the ADR_Zeiten set and reads them back as
' Worktime models. Each public member gets a fresh Entities context from the factory, opens its
' connection, and delegates to a private overload that takes the context; the public member saves
' when the overload leaves row edits unsaved. Reads go through GetWorktimes, an unexecuted joined
' query that adds workplace, business, department and activity details. Edits made directly on
' Worktime models are collected in _changedTimes by MarkAsChanged and Delete, and SaveChanges
' later copies them onto their rows. CalculateHours derives hours, and GetBookingDate derives the
' booking day of a new time.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.WorktimesStamping
Imports Models.Plans

Namespace WorktimesStamping

    Partial Public Class WorktimesStampingRepository
        Implements IWorktimesStampingRepository

        ''' <summary>
        ''' Carries the assignment of a new time from either a preset or a plan, so that one private
        ''' StampNewTime serves both public overloads.
        ''' </summary>
        Private Class NewTimeData

            Public Sub New()
            End Sub

            ''' <summary>
            ''' A preset carries no plan times, hours or break, so these stay Nothing, and
            ''' StampNewTime then stores 0 for the plan hours and plan break.
            ''' </summary>
            Public Sub New(preset As WorktimeAssignmentPreset)
                With preset
                    EmploymentUID = .EmploymentUID
                    WorkplaceUID = .WorkplaceUID
                    ActivityUID = .ActivityUID
                    EventUID = .EventUID
                    PlanUID = .PlanUID
                End With
            End Sub

            Public Sub New(plan As Plan)
                EmploymentUID = plan.EmploymentId
                WorkplaceUID = plan.WorkplaceId
                ActivityUID = plan.ActivityId
                EventUID = plan.EventId
                PlanUID = plan.PlanId
                PlanFrom = plan.From
                PlanUntil = plan.Until
                PlanHours = plan.Hours
                PlanBreak = plan.Break
            End Sub

            Public Property EmploymentUID As Guid
            Public Property WorkplaceUID As Guid
            Public Property ActivityUID As Guid
            Public Property EventUID As Guid?
            Public Property PlanUID As Guid?
            ''' <summary>
            ''' PlanFrom through PlanBreak are filled only by the plan constructor.
            ''' </summary>
            Public Property PlanFrom As Date?
            Public Property PlanUntil As Date?
            Public Property PlanHours As Double?
            Public Property PlanBreak As Double?

        End Class

        ''' <summary>
        ''' Called once per public operation. The Using block disposes each context at the end of
        ''' that call, so no tracked entity outlives the call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Worktime models edited in memory and waiting to be written. They stay here across calls
        ''' until SaveChanges succeeds or ClearChanges is called.
        ''' </summary>
        Private _changedTimes As New HashSet(Of Worktime)

        ''' <summary>
        ''' A Nothing factory fails here at construction rather than at the first stamp.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Stampt ein neue Zeit
        ''' </summary>
        ''' <returns>Gestempelte Zeitenreferenz, Nothing bei N/A-Zuweisung</returns>
        Public Function StampNewTime(preset As WorktimeAssignmentPreset, Optional dayTime As Date? = Nothing) As Worktime Implements IWorktimesStampingRepository.StampNewTime

            ' The connection is opened by hand so that it stays open for the whole context
            ' lifetime. The overload's insert and its read-back query then share one connection.
            Using context = _contextFactory()
                context.Database.Connection.Open()
                ' The private overload saves the new row itself, so no SaveChanges follows. It
                ' returns Nothing when the workplace has no business.
                Return StampNewTime(context, New NewTimeData(preset), dayTime)
            End Using

        End Function

        ''' <summary>
        ''' Works like the preset overload, but the new row also receives the plan's times, hours
        ''' and break.
        ''' </summary>
        Public Function StampNewTime(plan As Plan, Optional dayTime As Date? = Nothing) As Worktime Implements IWorktimesStampingRepository.StampNewTime

            Using context = _contextFactory()
                context.Database.Connection.Open()
                Return StampNewTime(context, New NewTimeData(plan), dayTime)
            End Using

        End Function

        ''' <summary>
        ''' Speichert die Endzeit
        ''' </summary>
        Public Sub StampEndTime(ByRef time As Worktime, Optional dayTime As Date? = Nothing) Implements IWorktimesStampingRepository.StampEndTime

            Using context = _contextFactory()
                context.Database.Connection.Open()
                StampEndTime(context, time, dayTime)
                ' The private StampEndTime only edits the tracked row, so this save is what
                ' persists the end.
                context.SaveChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Stampt eine Pause
        ''' </summary>
        Public Function StampBreakStart(time As Worktime, Optional dayTime As Date? = Nothing) As Worktime Implements IWorktimesStampingRepository.StampBreakStart

            Using context = _contextFactory()
                context.Database.Connection.Open()
                ' The break row is inserted and saved inside the overload.
                Return StampBreakStart(context, time, dayTime)
            End Using

        End Function

        Public Sub StampBreakEnd(ByRef break As Worktime, Optional dayTime As Date? = Nothing) Implements IWorktimesStampingRepository.StampBreakEnd

            Using context = _contextFactory()
                context.Database.Connection.Open()
                StampBreakEnd(context, break, dayTime)
                ' This save persists both the ended break row and the enlarged break totals of its
                ' parent row.
                context.SaveChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Lädt alle Zeiten einer Beschäftigung
        ''' </summary>
        Public Function GetEmploymentTimes(employmentId As Guid, [from] As Date, [until] As Date) As IList(Of Worktime) Implements IWorktimesStampingRepository.GetEmploymentTimes

            Using context = _contextFactory()
                context.Database.Connection.Open()

                ' dateOpen is the default Date. A time whose StampedStart equals it is judged open
                ' by a missing WorkEnd; otherwise it is judged open by a missing StampedEnd.
                Dim dateOpen As Date = Nothing
                ' AndAlso binds tighter than OrElse. A time qualifies if it is booked inside
                ' from..until, or if it is still open and booked before from; deleted times never
                ' qualify. Example: with from on the 3rd and until on the 5th, an open time of the
                ' 1st is returned, while a closed time of the 1st and any time of the 6th are not.
                Return GetWorktimes(context).Where(
                    Function(s) s.EmploymentUID = employmentId AndAlso
                               ((s.Day >= [from] AndAlso s.Day <= [until]) OrElse
                                (s.IsOpen OrElse If(s.StampedStart = dateOpen, Not s.WorkEnd.HasValue, Not s.StampedEnd.HasValue)) AndAlso s.Day < [from]) AndAlso
                               Not s.IsDeleted).ToList()

            End Using

        End Function

        ''' <summary>
        ''' Lädt alle Zeiten der angegebenen Veranstaltungen am angegebenen Tag
        ''' </summary>
        Public Function GetEventsWorktimes(eventIds As IEnumerable(Of Guid), day As Date) As IList(Of Worktime) Implements IWorktimesStampingRepository.GetEventsWorktimes

            Using context = _contextFactory()
                context.Database.Connection.Open()

                Dim dateOpen As Date = Nothing
                ' The two bounds together match only a Day equal to day, including its time part.
                ' Times without an event are left out.
                Return GetWorktimes(context).Where(
                    Function(s) s.EventUID IsNot Nothing AndAlso eventIds.Contains(s.EventUID.Value) AndAlso
                                s.Day >= day AndAlso
                                s.Day <= day AndAlso
                                Not s.IsDeleted).ToList()

            End Using

        End Function

        ''' <summary>
        ''' Storniert die Zeit
        ''' </summary>
        Public Sub Delete(time As Worktime) Implements IWorktimesStampingRepository.Delete

            ' A Nothing time is ignored.
            If time Is Nothing Then Return

            ' Eintrag markieren
            time.IsDeleted = True
            ' Delete only flags the model. The row's Storno is written when SaveChanges copies the
            ' tracked times.
            MarkAsChanged(time)

        End Sub

        ''' <summary>
        ''' Zeit für bestehende Zeit ändern
        ''' </summary>
        Public Sub ChangeTime(
            ByRef time As Worktime,
            ByRef currentTimes As IList(Of Models.WorktimesStamping.Worktime),
            newStart As Date?,
            newEnd As Date?,
            newBreak As Double?) Implements IWorktimesStampingRepository.ChangeTime

            Using context = _contextFactory()
                context.Database.Connection.Open()
                ' The overload edits the row and updates both time and its entry in currentTimes;
                ' this call then saves the row.
                ChangeTime(context, time, currentTimes, newStart, newEnd, newBreak)
                context.SaveChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Cancels the listed breaks of worktime and recounts its break total. With deletedBreaks
        ''' Nothing, it only recounts.
        ''' </summary>
        Public Sub UpdateBreaks(
            ByRef worktime As Worktime,
            Optional deletedBreaks As IEnumerable(Of Guid) = Nothing) Implements IWorktimesStampingRepository.UpdateBreaks

            Using context = _contextFactory()
                context.Database.Connection.Open()
                UpdateBreaks(context, worktime, deletedBreaks)
                context.SaveChanges()
            End Using

        End Sub

        Public Sub MarkAsChanged(time As Worktime) Implements IWorktimesStampingRepository.MarkAsChanged

            ' A Nothing time is ignored, and a time already in the set is not added again.
            If time Is Nothing Then Return
            If _changedTimes.Contains(time) Then Return
            _changedTimes.Add(time)

        End Sub

        ''' <summary>
        ''' Löscht die Änderungsliste
        ''' </summary>
        Public Sub ClearChanges() Implements IWorktimesStampingRepository.ClearChanges

            ' Drops pending model edits without writing them.
            _changedTimes.Clear()

        End Sub

        ''' <summary>
        ''' Speichert Änderungen
        ''' </summary>
        Public Sub SaveChanges() Implements IWorktimesStampingRepository.SaveChanges

            Using context = _contextFactory()
                context.Database.Connection.Open()
                ' Models are copied onto rows first, then persisted, and only then is the list
                ' cleared. If the database save throws, ClearChanges is skipped and the edits stay
                ' queued.
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Speichert Änderungen
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            ' Only copies the tracked models onto rows of the given context. The caller must call
            ' context.SaveChanges, and the list is not cleared here.
            If _changedTimes.Count > 0 Then SaveChangedTimes(context)

        End Sub

        ''' <summary>
        ''' Loads the rows of all tracked times in one query. A tracked time whose row is not found
        ''' is skipped without notice.
        ''' </summary>
        Private Sub SaveChangedTimes(context As Entities)

            ' Lade alle Worktimes für alle changed worktimes
            Dim changedIds = _changedTimes.Select(Function(x) x.TimeUID)

            ' The ID selection is lazy, and its Contains is sent to the database as a list of
            ' keys. The dictionary then gives each model its row by ZeitUID.
            Dim changedWorktimes = (From x In context.ADR_ZeitenSet
                                   Where changedIds.Contains(x.ZeitUID)).ToDictionary(Function(x) x.ZeitUID, Function(x) x)

            Dim currentWorktime As ADR_Zeiten = Nothing

            For Each changedTime In _changedTimes

                If changedWorktimes.TryGetValue(changedTime.TimeUID, currentWorktime) Then

                    With changedTime
                        currentWorktime.ArbeitsplatzUID = .WorkplaceUID
                        currentWorktime.BeschäftigungUID = .EmploymentUID
                        currentWorktime.Buchungsdatum = .Day
                        currentWorktime.Geändert = .ChangedAt
                        currentWorktime.GeändertVonUID = .ChangedByUID
                        ' Geht and Offen are derived from whether WorkEnd has a value, not from
                        ' the model's IsOpen.
                        currentWorktime.Geht = .WorkEnd.HasValue
                        currentWorktime.GerundetBis = .WorkEnd
                        ' Rounded hours are the span from WorkStart to WorkEnd, rounded to two
                        ' places, and the break is not subtracted. For example, 08:00 to 16:30
                        ' gives 8.5. An open time stores 0.
                        currentWorktime.GerundetStd = If(.WorkEnd.HasValue, Math.Round(.WorkEnd.Value.Subtract(.WorkStart).TotalHours, 2), 0)
                        currentWorktime.GerundetVon = .WorkStart
                        currentWorktime.MitarbeiterAktion = CInt(.EmploymentState)
                        currentWorktime.Notiz = .Note
                        currentWorktime.Offen = Not .WorkEnd.HasValue
                        currentWorktime.ParentUID = .ParentUID
                        currentWorktime.Pausendauer = .Break
                        ' This comparison must run before Status is overwritten below. It ensures
                        ' the status user and status date change only when the status itself
                        ' changes.
                        If currentWorktime.Status <> .State Then
                            currentWorktime.StatusBenutzerUID = .ChangedByUID
                            currentWorktime.StatusDate = .ChangedAt
                        End If
                        currentWorktime.Status = CInt(.State)
                        currentWorktime.Storno = .IsDeleted
                        currentWorktime.TätigkeitUID = .ActivityUID
                        currentWorktime.VeranstaltungUID = .EventUID
                        currentWorktime.Pause = .IsBreak

                    End With

                End If

            Next

        End Sub

        ''' <summary>
        ''' Returns the moment halfway between the two dates, computed from half the tick
        ''' difference. For example, 08:00 and 09:00 give 08:30; if secondDate is earlier, the
        ''' result lies before firstDate.
        ''' </summary>
        Private Function GetDateAverage(firstDate As Date, secondDate As Date) As Date

            Dim dblTicks = secondDate.Subtract(firstDate).Ticks / 2
            Dim halfDate = New TimeSpan(CLng(dblTicks))

            Return firstDate.Add(halfDate)

        End Function

        ''' <summary>
        ''' Berechnet die Anzahl der Stunden
        ''' </summary>
        Public Function CalculateHours(startTime? As Date, endTime? As Date) As Double Implements IWorktimesStampingRepository.CalculateHours

            ' Either value missing gives 0 hours.
            If startTime.HasValue = False OrElse endTime.HasValue = False Then
                Return 0
            End If

            ' An end earlier than the start is moved one day later, so a shift across midnight
            ' counts forward. For example, 22:00 to 06:00 becomes 22:00 to 06:00 of the next day,
            ' which is 8 hours.
            Dim end2 As Date = If(startTime.Value > endTime.Value, endTime.Value.AddDays(1), endTime.Value)
            Dim ts As TimeSpan = end2.Subtract(startTime.Value)
            ' Duration turns a still negative span positive. For example, a start of the 3rd at
            ' 10:00 and an end of the 1st at 10:00 become the 2nd at 10:00 after the shift, giving
            ' -24 hours and then 24.
            ts = ts.Duration()

            ' Midpoints round away from zero, so 0.125 hours becomes 0.13.
            Return Math.Round(ts.TotalHours, 2, MidpointRounding.AwayFromZero)

        End Function

        ''' <summary>
        ''' dayChange is the day-change moment on the stamp's calendar day. The type decides whether
        ''' stamps on one side of it move to a neighbouring day.
        ''' </summary>
        Private Function GetBookingDate(dayChange As Date, type As Tageswechseltypen, roundedTime As Date) As Date

            Select Case type

                Case Tageswechseltypen.EntspechendTag
                    ' With the day change at 04:00 on the 5th, a stamp at 05:00 on the 5th books
                    ' to the 6th, and a stamp at 03:00 books to the 5th.
                    Return If(roundedTime >= dayChange, roundedTime.Date.AddDays(1), roundedTime.Date)

                Case Tageswechseltypen.EntsprechendVortag
                    ' With the day change at 04:00 on the 5th, a stamp at 03:00 on the 5th books
                    ' to the 4th, and a stamp at 05:00 books to the 5th.
                    Return If(roundedTime <= dayChange, roundedTime.Date.AddDays(-1), roundedTime.Date)

                Case Else
                    Return roundedTime.Date

            End Select

        End Function

#Region " Stamping on a context "

        ''' <summary>
        ''' Unexecuted query of the stored times with their workplace, business, department and
        ''' activity; times without a workplace are left out.
        ''' </summary>
        Private Function GetWorktimes(context As Entities) As IQueryable(Of Worktime)
            ' Inner joins drop times whose workplace, business or department is not found, while
            ' the activity is an outer join. Without an activity, ActivityUID becomes Guid.Empty.
            ' WorkStart falls back to the stamped start when there is no rounded start.
            Return From x In context.ADR_ZeitenSet
                   Join workplace In context.FST_ArbeitsplätzeSet On x.ArbeitsplatzUID.Value Equals workplace.ArbeitsplatzUID
                   Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
                   Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                   Group Join activity In context.FST_TätigkeitenSet On x.TätigkeitUID.Value Equals activity.TätigkeitUID Into activities = Group
                   From activity In activities.DefaultIfEmpty()
                   Select New Worktime With {
                       .TimeUID = x.ZeitUID, .ParentUID = x.ParentUID, .Day = x.Buchungsdatum, .Note = x.Notiz,
                       .ChangedAt = x.Geändert, .ChangedByUID = x.GeändertVonUID, .CreatedAt = x.Erstellt, .CreatedByUID = x.ErstelltVonUID,
                       .EmploymentState = CType(x.MitarbeiterAktion, ZeitenMitarbeiterAktion), .State = CType(x.Status, ZeitenStatusEinsatz),
                       .IsBreak = x.Pause, .IsDeleted = x.Storno, .IsOpen = x.Offen, .EmploymentUID = x.BeschäftigungUID,
                       .WorkStart = If(x.GerundetVon, x.ErfasstVon), .WorkEnd = x.GerundetBis, .Break = x.Pausendauer, .WorkedHours = x.GerundetStd,
                       .StampedStart = x.ErfasstVon, .StampedEnd = x.ErfasstBis, .StampedBreak = x.Stempelpause, .StampedHours = x.ErfasstStd,
                       .PlanId = x.PlanUID, .PlanFrom = x.PlanVon, .PlanUntil = x.PlanBis, .PlanBreak = x.Planpause, .PlanHours = x.PlanStd,
                       .EventUID = x.VeranstaltungUID,
                       .ActivityUID = If(activity Is Nothing, Guid.Empty, activity.TätigkeitUID), .ActivityName = activity.Bezeichnung,
                       .ActivityShortname = activity.Kürzel,
                       .BusinessUID = business.BetriebUID, .BusinessName = business.Bezeichnung, .BusinessShortname = business.Kürzel, .BusinessColor = business.Farbe,
                       .DepartmentUID = department.AbteilungUID, .DepartmentName = department.Bezeichnung, .DepartmentShortname = department.Kürzel,
                       .WorkplaceUID = workplace.ArbeitsplatzUID, .WorkplaceName = workplace.Bezeichnung, .WorkplaceShortname = workplace.Kürzel}
        End Function

        Private Function GetWorktime(context As Entities, timeUID As Guid) As Worktime
            ' Nothing when no row matches, or when the joins drop the row.
            Return GetWorktimes(context).FirstOrDefault(Function(x) x.TimeUID = timeUID)
        End Function

        ''' <summary>
        ''' Stores an open time that starts at dayTime (now without it), booked to the day that the
        ''' workplace's business and its day change give; Nothing for an unknown workplace.
        ''' </summary>
        Private Function StampNewTime(context As Entities, data As NewTimeData, dayTime As Date?) As Worktime
            ' Without dayTime, the stamp is the current local time.
            Dim stamp = If(dayTime, Date.Now)
            Dim business = (From workplace In context.FST_ArbeitsplätzeSet
                            Join company In context.FST_BetriebeSet On workplace.BetriebUID Equals company.BetriebUID
                            Where workplace.ArbeitsplatzUID = data.WorkplaceUID
                            Select company.Tageswechsel, company.TageswechselTyp).FirstOrDefault()
            ' For a workplace without a business, nothing is written and Nothing is returned.
            If business Is Nothing Then Return Nothing
            ' The booking day comes from the stamp's date plus the business's Tageswechsel offset.
            ' The rounded start equals the stamped start, and the row starts as an open arrival.
            Dim time As New ADR_Zeiten With {
                .ZeitUID = Guid.NewGuid(), .BeschäftigungUID = data.EmploymentUID, .ArbeitsplatzUID = data.WorkplaceUID,
                .TätigkeitUID = data.ActivityUID, .VeranstaltungUID = data.EventUID,
                .PlanUID = data.PlanUID, .PlanVon = data.PlanFrom, .PlanBis = data.PlanUntil,
                .PlanStd = If(data.PlanHours, 0), .Planpause = If(data.PlanBreak, 0),
                .Buchungsdatum = GetBookingDate(stamp.Date.Add(business.Tageswechsel), CType(business.TageswechselTyp, Tageswechseltypen), stamp),
                .ErfasstVon = stamp, .GerundetVon = stamp, .Kommt = True, .Offen = True,
                .Erstellt = Date.Now, .Geändert = Date.Now, .StatusDate = Date.Now}
            context.ADR_ZeitenSet.Add(time)
            ' The row is saved at once so that the joined read-back query finds it and fills in
            ' the names.
            context.SaveChanges()
            Return GetWorktime(context, time.ZeitUID)
        End Function

        ''' <summary>Ends the time at dayTime (now without it); its hours are less its breaks.</summary>
        Private Sub StampEndTime(context As Entities, ByRef time As Worktime, dayTime As Date?)
            Dim stamp = If(dayTime, Date.Now)
            Dim timeUID = time.TimeUID
            ' First throws when no row has this ID.
            Dim row = context.ADR_ZeitenSet.First(Function(x) x.ZeitUID = timeUID)
            EndRow(row, stamp)
            ' Hours are the stamped span less the break, floored at 0. For example, 8.5 stamped
            ' hours with a 0.5 break give 8.0.
            row.GerundetStd = Math.Max(0, Math.Round(row.ErfasstStd - row.Pausendauer, 2))
            ' The model mirrors the row, so callers need not reload it.
            time.StampedEnd = stamp
            time.StampedHours = row.ErfasstStd
            time.WorkEnd = stamp
            time.WorkedHours = row.GerundetStd
            time.IsOpen = False
        End Sub

        ''' <summary>Stores an open break under the time, starting at dayTime (now without it).</summary>
        Private Function StampBreakStart(context As Entities, time As Worktime, dayTime As Date?) As Worktime
            Dim stamp = If(dayTime, Date.Now)
            ' The break takes over its time's employment, workplace, activity, event and booking
            ' day. A break after the day change therefore stays on its time's day, and the
            ' read-back joins still find it.
            Dim break As New ADR_Zeiten With {
                .ZeitUID = Guid.NewGuid(), .ParentUID = time.TimeUID, .Pause = True, .BeschäftigungUID = time.EmploymentUID,
                .ArbeitsplatzUID = time.WorkplaceUID, .TätigkeitUID = time.ActivityUID, .VeranstaltungUID = time.EventUID,
                .Buchungsdatum = time.Day, .ErfasstVon = stamp, .GerundetVon = stamp, .Offen = True,
                .Erstellt = Date.Now, .Geändert = Date.Now, .StatusDate = Date.Now}
            context.ADR_ZeitenSet.Add(break)
            context.SaveChanges()
            Return GetWorktime(context, break.ZeitUID)
        End Function

        ''' <summary>Ends the break at dayTime (now without it) and adds its hours to its time's break.</summary>
        Private Sub StampBreakEnd(context As Entities, ByRef break As Worktime, dayTime As Date?)
            Dim stamp = If(dayTime, Date.Now)
            Dim breakUID = break.TimeUID
            Dim parentUID = break.ParentUID
            Dim row = context.ADR_ZeitenSet.First(Function(x) x.ZeitUID = breakUID)
            EndRow(row, stamp)
            ' A break's rounded hours equal its stamped hours, with nothing deducted.
            row.GerundetStd = row.ErfasstStd
            Dim parent = context.ADR_ZeitenSet.FirstOrDefault(Function(x) x.ZeitUID = parentUID)
            If parent IsNot Nothing Then
                ' Both break totals of the parent grow by this break. For example, 0.5 plus a 0.25
                ' break gives 0.75. The parent's rounded hours are not recomputed here, and a
                ' missing parent is skipped.
                parent.Pausendauer += row.ErfasstStd
                parent.Stempelpause += row.ErfasstStd
            End If
            break.StampedEnd = stamp
            break.WorkEnd = stamp
            break.StampedHours = row.ErfasstStd
            break.WorkedHours = row.ErfasstStd
            break.IsOpen = False
        End Sub

        ''' <summary>
        ''' Shared by the end of a time and the end of a break. The rounded end is set equal to the
        ''' stamped end.
        ''' </summary>
        Private Sub EndRow(row As ADR_Zeiten, stamp As Date)
            row.ErfasstBis = stamp
            row.GerundetBis = stamp
            ' The hours use the wrap across midnight, and a missing stamped start gives 0.
            row.ErfasstStd = CalculateHours(row.ErfasstVon, stamp)
            row.Geht = True
            row.Offen = False
            row.Geändert = Date.Now
        End Sub

        ''' <summary>
        ''' Sets the given start, end and break of the time (what is Nothing stays) and its hours
        ''' less the break; the time in currentTimes is replaced by the changed one.
        ''' </summary>
        Private Sub ChangeTime(context As Entities, ByRef time As Worktime, ByRef currentTimes As IList(Of Worktime),
                               newStart As Date?, newEnd As Date?, newBreak As Double?)
            Dim timeUID = time.TimeUID
            Dim row = context.ADR_ZeitenSet.First(Function(x) x.ZeitUID = timeUID)
            ' Only the parts that are given are overwritten.
            If newStart.HasValue Then row.GerundetVon = newStart
            If newEnd.HasValue Then
                row.GerundetBis = newEnd
                row.Geht = True
                row.Offen = False
            End If
            If newBreak.HasValue Then row.Pausendauer = newBreak.Value
            ' Rounded hours come from the rounded span with the midnight wrap, less the break,
            ' floored at 0. For example, 22:00 to 06:00 with a 0.5 break gives 7.5. A time that is
            ' still open has no rounded end and gets 0.
            row.GerundetStd = Math.Max(0, Math.Round(CalculateHours(row.GerundetVon, row.GerundetBis) - row.Pausendauer, 2))
            row.Geändert = Date.Now
            time.WorkStart = If(row.GerundetVon, row.ErfasstVon)
            time.WorkEnd = row.GerundetBis
            time.Break = row.Pausendauer
            time.WorkedHours = row.GerundetStd
            time.IsOpen = row.Offen
            ' A ByRef parameter cannot be used inside a lambda in Visual Basic, so a local copy is
            ' needed.
            Dim changed = time
            ' FindIndex works on a copy of the list, and the assignment then replaces the entry in
            ' currentTimes itself. A time not in the list leaves the list unchanged.
            Dim index = currentTimes.ToList().FindIndex(Function(x) x.TimeUID = changed.TimeUID)
            If index >= 0 Then currentTimes(index) = changed
        End Sub

        ''' <summary>
        ''' Cancels the deleted breaks of the time; its break becomes the sum of the breaks left.
        ''' </summary>
        Private Sub UpdateBreaks(context As Entities, ByRef worktime As Worktime, deletedBreaks As IEnumerable(Of Guid))
            Dim timeUID = worktime.TimeUID
            ' A Nothing list counts as no deletions.
            Dim deleted = If(deletedBreaks, {}).ToList()
            ' Only breaks that are not yet cancelled are loaded. The cancellations set below are
            ' seen by the sum because the same entities are reused.
            Dim breaks = context.ADR_ZeitenSet.Where(Function(x) x.ParentUID = timeUID AndAlso x.Pause AndAlso Not x.Storno).ToList()
            For Each break In breaks.Where(Function(x) deleted.Contains(x.ZeitUID))
                break.Storno = True
            Next
            Dim row = context.ADR_ZeitenSet.First(Function(x) x.ZeitUID = timeUID)
            ' The new break is the sum of the remaining breaks' rounded hours. For example, breaks
            ' of 0.25, 0.5 and 0.25 with the 0.5 break deleted give 0.5. The time's rounded hours
            ' and stamped break are left as they are.
            row.Pausendauer = breaks.Where(Function(x) Not x.Storno).Sum(Function(x) x.GerundetStd)
            worktime.Break = row.Pausendauer
        End Sub

#End Region

    End Class

End Namespace
