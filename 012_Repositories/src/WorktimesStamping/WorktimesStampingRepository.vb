Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.WorktimesStamping
Imports Models.Plans

Namespace WorktimesStamping

    Partial Public Class WorktimesStampingRepository
        Implements IWorktimesStampingRepository

        Private Class NewTimeData

            Public Sub New()
            End Sub

            ''' <summary>
            ''' A preset carries no plan, so the plan times, hours and break stay Nothing.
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
                PlanUID = plan.Id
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
            Public Property PlanFrom As Date?
            Public Property PlanUntil As Date?
            Public Property PlanHours As Double?
            Public Property PlanBreak As Double?

        End Class

        Private _contextFactory As Func(Of Entities)
        Private _changedTimes As New HashSet(Of Worktime)

        Public Sub New(contextFactory As Func(Of Entities))
            ' A factory is required, because every public operation creates its own context from
            ' it.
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

            Using context = _contextFactory()
                ' The connection is opened explicitly so that it stays open for all queries run on
                ' this context.
                context.Database.Connection.Open()
                Return StampNewTime(context, New NewTimeData(preset), dayTime)
            End Using

        End Function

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
                context.SaveChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Stampt eine Pause
        ''' </summary>
        Public Function StampBreakStart(time As Worktime, Optional dayTime As Date? = Nothing) As Worktime Implements IWorktimesStampingRepository.StampBreakStart

            Using context = _contextFactory()
                context.Database.Connection.Open()
                Return StampBreakStart(context, time, dayTime)
            End Using

        End Function

        Public Sub StampBreakEnd(ByRef break As Worktime, Optional dayTime As Date? = Nothing) Implements IWorktimesStampingRepository.StampBreakEnd

            Using context = _contextFactory()
                context.Database.Connection.Open()
                StampBreakEnd(context, break, dayTime)
                context.SaveChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Lädt alle Zeiten einer Beschäftigung
        ''' </summary>
        Public Function GetEmploymentTimes(employmentId As Guid, [from] As Date, [until] As Date) As IList(Of Worktime) Implements IWorktimesStampingRepository.GetEmploymentTimes

            Using context = _contextFactory()
                context.Database.Connection.Open()

                Dim dateOpen As Date = Nothing
                ' Keeps times booked within from and until, plus older times before from that are
                ' still open, so unfinished shifts from earlier days show up too. Whether an older
                ' time counts as open follows the stamped end if a start was stamped, otherwise
                ' the work end. Cancelled times are always excluded.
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
                ' Day must equal the given day exactly, so a time-of-day part in day would match
                ' nothing.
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

            If time Is Nothing Then Return

            ' Eintrag markieren
            time.IsDeleted = True
            ' This only marks the time as cancelled; nothing is written until SaveChanges.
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
                ChangeTime(context, time, currentTimes, newStart, newEnd, newBreak)
                context.SaveChanges()
            End Using

        End Sub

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

            If time Is Nothing Then Return
            ' The set ignores duplicates, so marking the same time twice saves it once.
            If _changedTimes.Contains(time) Then Return
            _changedTimes.Add(time)

        End Sub

        ''' <summary>
        ''' Löscht die Änderungsliste
        ''' </summary>
        Public Sub ClearChanges() Implements IWorktimesStampingRepository.ClearChanges

            _changedTimes.Clear()

        End Sub

        ''' <summary>
        ''' Speichert Änderungen
        ''' </summary>
        Public Sub SaveChanges() Implements IWorktimesStampingRepository.SaveChanges

            Using context = _contextFactory()
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' The change list is cleared only after the database save, so the changes stay
                ' collected if saving throws.
                ClearChanges()
            End Using

        End Sub

        ''' <summary>
        ''' Speichert Änderungen
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            If _changedTimes.Count > 0 Then SaveChangedTimes(context)

        End Sub

        Private Sub SaveChangedTimes(context As Entities)

            ' Lade alle Worktimes für alle changed worktimes
            Dim changedIds = _changedTimes.Select(Function(x) x.TimeUID)

            ' Only rows that already exist in the database are loaded, so a changed time without a
            ' matching row is skipped without error.
            Dim changedWorktimes = (From x In context.ADR_ZeitenSet
                                   Where changedIds.Contains(x.ZeitUID)).ToDictionary(Function(x) x.ZeitUID, Function(x) x)

            Dim currentStimes As ADR_Zeiten = Nothing

            For Each startTime In _changedTimes

                If changedWorktimes.TryGetValue(startTime.TimeUID, currentStimes) Then

                    With startTime
                        currentStimes.ArbeitsplatzUID = .WorkplaceUID
                        currentStimes.BeschäftigungUID = .EmploymentUID
                        currentStimes.Buchungsdatum = .Day
                        currentStimes.Geändert = .ChangedAt
                        currentStimes.GeändertVonUID = .ChangedByUID
                        ' Geht and Offen are both derived from WorkEnd, so they are always
                        ' opposite.
                        currentStimes.Geht = .WorkEnd.HasValue
                        currentStimes.GerundetBis = .WorkEnd
                        ' Hours from start to end, rounded to two decimals, for example 08:00 to
                        ' 16:45 gives 8.75; an open time with no end stores 0.
                        currentStimes.GerundetStd = If(.WorkEnd.HasValue, Math.Round(.WorkEnd.Value.Subtract(.WorkStart).TotalHours, 2), 0)
                        currentStimes.GerundetVon = .WorkStart
                        currentStimes.MitarbeiterAktion = CInt(.EmploymentState)
                        currentStimes.Notiz = .Note
                        currentStimes.Offen = Not .WorkEnd.HasValue
                        currentStimes.ParentUID = .ParentUID
                        currentStimes.Pausendauer = .Break
                        ' Compare before Status is overwritten below, so the status user and date
                        ' move only when the state actually differs; keep this check ahead of that
                        ' assignment.
                        If currentStimes.Status <> .State Then
                            currentStimes.StatusBenutzerUID = .ChangedByUID
                            currentStimes.StatusDate = .ChangedAt
                        End If
                        currentStimes.Status = CInt(.State)
                        currentStimes.Storno = .IsDeleted
                        currentStimes.TätigkeitUID = .ActivityUID
                        currentStimes.VeranstaltungUID = .EventUID
                        currentStimes.Pause = .IsBreak

                    End With

                End If

            Next

        End Sub

        ''' <summary>
        ''' Midpoint of two dates, for example 08:00 and 10:00 gives 09:00.
        ''' </summary>
        Private Function GetDateAverage(firstDate As Date, secondDate As Date) As Date

            Dim dblTicks = secondDate.Subtract(firstDate).Ticks / 2
            ' CLng rounds the halved tick count to a whole tick.
            Dim halfDate = New TimeSpan(CLng(dblTicks))

            Return firstDate.Add(halfDate)

        End Function

        ''' <summary>
        ''' Berechnet die Anzahl der Stunden
        ''' </summary>
        Public Function CalculateHours(startTime? As Date, endTime? As Date) As Double Implements IWorktimesStampingRepository.CalculateHours

            ' Either value missing yields 0 rather than an error.
            If startTime.HasValue = False OrElse endTime.HasValue = False Then
                Return 0
            End If

            ' An end earlier than the start is taken as the next day, so 22:00 to 06:00 gives 8
            ' hours.
            Dim end2 As Date = If(startTime.Value > endTime.Value, endTime.Value.AddDays(1), endTime.Value)
            Dim ts As TimeSpan = end2.Subtract(startTime.Value)
            ts = ts.Duration()

            ' Rounded to two decimals with halves away from zero, so 7.125 hours becomes 7.13.
            Return Math.Round(ts.TotalHours, 2, MidpointRounding.AwayFromZero)

        End Function

        ''' <summary>
        ''' Maps a rounded stamp to its booking date relative to the day change time.
        ''' </summary>
        Private Function GetBookingDate(dayChange As Date, type As Tageswechseltypen, roundedTime As Date) As Date

            Select Case type

                Case Tageswechseltypen.EntspechendTag
                    ' At or after the day change the time books to the following day.
                    Return If(roundedTime >= dayChange, roundedTime.Date.AddDays(1), roundedTime.Date)

                Case Tageswechseltypen.EntsprechendVortag
                    ' At or before the day change the time books to the previous day; a stamp
                    ' exactly at the change falls to the other side from the case above.
                    Return If(roundedTime <= dayChange, roundedTime.Date.AddDays(-1), roundedTime.Date)

                Case Else
                    Return roundedTime.Date

            End Select

        End Function

    End Class

End Namespace
