' Reads and writes time-clock stamps for an employment through Entity Framework contexts made by
' the factory given to the constructor; every public call opens its own context and disposes it.
' GetStampingInformation tries a chain of sources in a fixed order: the open time, a nearby plan,
' availabilities, the caller's defaults, and finally any workplace. It keeps the first result and
' derives the allowed next actions from the start times it carries. PerformStampingAction
' dispatches on the action to add or close rows in ADR_ZeitenSet. A break is a row whose ParentUID
' holds the work row's ZeitUID, and its hours are added to the work row's break totals when it
' ends. GetWorkplacesQuery and GetActivitiesQuery are shared unexecuted queries that the lookups
' narrow further, so their filters run in the database.
Imports System.Data.Entity
Imports DynamicInterfaceProxy
Imports Lorvator.DataModels.HumanResources
Imports Models.Employees
Imports Models.Organization
Imports Models.Stamping

Namespace Stamping
Partial Public Class StampingRepository
    Implements IStampingRepository

    ''' <summary>
    ''' Called once per operation; each context lives only inside one Using block, so no tracked
    ''' entities or connections outlive a call.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Rejects a missing factory up front, because every method invokes it without a check.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Flat projection of one workplace row joined with its business and department names; it is
    ''' built only by GetWorkplacesQuery, and callers filter on its IDs before the query runs.
    ''' </summary>
    Private Class Workplace
        Public Property WorkplaceUID As Guid
        Public Property Name As String
        Public Property BusinessUID As Guid
        Public Property BusinessName As String
        Public Property DepartmentUID As Guid
        Public Property DepartmentName As String
    End Class

    ''' <summary>
    ''' Each action value has its own handler; a value matched by no Case does nothing and raises no
    ''' error.
    ''' </summary>
    Public Sub PerformStampingAction(information As StampingInformation) Implements IStampingRepository.PerformStampingAction
        If information Is Nothing Then Throw New ArgumentNullException(NameOf(information))
        Select Case information.Action
            Case StampingActions.BreakEnd
                StampBreakEnd(information)
            Case StampingActions.BreakStart
                StampBreakStart(information)
            Case StampingActions.WorkEnd
                StampWorkEnd(information)
            Case StampingActions.WorkStart
                StampWorkStart(information)
        End Select
    End Sub

    ''' <summary>
    ''' Merges the request's note into an existing note. Existing Nothing or "" gives the request's
    ''' note; existing "Late bus" with incoming "bus" stays "Late bus", because the check ignores
    ''' case; existing "late" with incoming "bus" becomes "late, bus".
    ''' </summary>
    Private Function GetNote(information As StampingInformation, note As String) As String
        ' With no incoming note, the existing note comes back unchanged and is not cut to 255
        ' characters.
        If information.Note Is Nothing Then Return note

        note = If(note Is Nothing,
                  information.Note,
                  If(note.ToUpper().Contains(information.Note.ToUpper()),
                     note,
                     If(note.Length = 0, information.Note, String.Format("{0}, {1}", note, information.Note))))

        ' Only a merged or newly taken note is cut to its first 255 characters.
        If note IsNot Nothing AndAlso note.Length > 255 Then
            note = note.Substring(0, 255)
        End If

        Return note
    End Function

    ''' <summary>
    ''' Returns elapsed hours between two stamps, or 0 when either is missing.
    ''' </summary>
    Private Function CalculateHours(startTime As DateTime?,
                                    endTime As DateTime?) As Double

        If Not startTime.HasValue OrElse Not endTime.HasValue Then Return 0

        Dim startDate As DateTime = startTime.Value
        Dim endDate As DateTime = endTime.Value

        ' A start later than the end is read as crossing midnight; for example, start 22:00 and
        ' end 06:00 on the same date give an end on the next day and 8 hours.
        If startDate > endDate Then endDate = endDate.AddDays(1)

        Dim result As TimeSpan = endDate.Subtract(startDate)
        ' Duration keeps the span non-negative whatever the order of the inputs.
        result = result.Duration()

        ' Rounds to two decimals with midpoints away from zero; for example, 80 minutes gives
        ' 1.33, and 7.5 minutes (0.125 h) gives 0.13.
        Return Math.Round(result.TotalHours, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' dayChange is the business's day-change time on the stamp's date. For j24von4bis4, a stamp at
    ''' or before it counts to the previous date: with day change 04:00, a stamp at 03:30 on the
    ''' 10th books the 9th, and one at 05:00 books the 10th. For j24von8bis8, a stamp at or after it
    ''' counts to the next date: with day change 20:00, a stamp at 21:00 on the 10th books the 11th.
    ''' Any other type books the calendar date.
    ''' </summary>
    Private Function GetBuchungsdatum(dayChange As DateTime,
                                      type As HumanResourcesEnums.Tageswechseltypen,
                                      roundedTime As DateTime) As DateTime

        Select Case type
            Case HumanResourcesEnums.Tageswechseltypen.j24von4bis4
                Return If(roundedTime <= dayChange, roundedTime.Date().AddDays(-1), roundedTime.Date())
            Case HumanResourcesEnums.Tageswechseltypen.j24von8bis8
                Return If(roundedTime >= dayChange, roundedTime.Date().AddDays(1), roundedTime.Date())
            Case Else
                Return roundedTime.Date()
        End Select
    End Function

    ''' <summary>
    ''' Uses its own short-lived context; returns Nothing when no employment matches the UID.
    ''' </summary>
    Public Function GetEmploymentInfo(employmentUID As Guid) As Employment Implements IStampingRepository.GetEmploymentInfo
        Using context = _contextFactory()
            Return GetEmploymentInfo(context, employmentUID)
        End Using
    End Function

    ''' <summary>
    ''' Inner-joins the employment with its person row by MitarbeiterUID, so an employment without
    ''' that row yields Nothing. The photo is the small one, or Nothing when the person has no photo
    ''' row.
    ''' </summary>
    Private Function GetEmploymentInfo(context As Entities,
                                       employmentUID As Guid) As Employment

        Return (From x In context.ADR_BeschäftigungenSet
                Join y In context.ADRSet On x.MitarbeiterUID Equals y.MitarbeiterUID
                Where x.BeschäftigungUID = employmentUID
                Select New Employment With {
                    .DefaultActivity = x.StammtätigkeitUID,
                    .DefaultBusiness = x.StammbetriebUID,
                    .DefaultDepartment = x.StammabteilungUID,
                    .DefaultWorkplace = x.StammarbeitsplatzUID,
                    .EmployeeFoto = If(y.ADR_Fotos Is Nothing, Nothing, y.ADR_Fotos.FotoKlein),
                    .EmployeeId = y.Suchcode,
                    .EmployeeName = y.Rufname,
                    .EmploymentUID = x.BeschäftigungUID,
                    .Gender = y.Geschlecht
                }).FirstOrDefault()

    End Function

    ''' <summary>
    ''' Returns Nothing for an empty employment UID or a missing business or department list, and
    ''' throws when the employment itself is not found. It then takes the first non-Nothing result
    ''' of the five steps below, each consulted only when the earlier ones gave nothing.
    ''' </summary>
    Public Function GetStampingInformation(employmentUID As Guid,
                                           day As Date,
                                           deltaPlan As Integer,
                                           businesses As IEnumerable(Of Guid),
                                           departments As IEnumerable(Of Guid),
                                           defaultWorkplaceUID As Guid,
                                           defaultActivityUID As Guid) As StampData Implements IStampingRepository.GetStampingInformation

        If employmentUID = Guid.Empty OrElse
           businesses Is Nothing OrElse
           departments Is Nothing Then Return Nothing

        Using context = _contextFactory()
            ' Opening the connection explicitly makes Entity Framework keep it open across all the
            ' step queries below, instead of opening and closing it per query; the Using block
            ' closes it.
            context.SetAsReadOnly()
            context.Database.Connection.Open()

            ' Employment data
            Dim employmentInfo As Employment = GetEmploymentInfo(context, employmentUID)

            ' A missing employment is an error here, unlike the argument checks above, which
            ' return Nothing.
            If employmentInfo Is Nothing Then
                Throw New ArgumentException($"Employment data for UID {employmentUID} not found.")
            End If

            ' Fall 1 - Bereits gestempelt und noch aktiv
            Dim result As StampData = GetOffeneZeit(context, employmentUID)

            ' Fall 2 - eingeplant
            If result Is Nothing Then result = GetPlandaten(context, employmentUID, day, deltaPlan, businesses, departments)

            ' Fall 3 - Einsetzbarkeit
            If result Is Nothing Then result = GetStempeldatenAusEinsetzbarkeiten(context, employmentUID, businesses, departments, day, defaultWorkplaceUID, defaultActivityUID, employmentInfo)

            ' Fall 4 - individuell eingestellter Standard
            If result Is Nothing Then result = GetStandardStempeldaten(context, defaultWorkplaceUID, defaultActivityUID, employmentUID)

            ' Fall 5: Ermittlung irgendeines möglichen Arbeitsplatzes und Tätigkeit
            If result Is Nothing Then result = GetFallbackStempeldaten(context, businesses, departments, employmentUID)

            ' Whichever step produced the data, the next actions follow only from the two start
            ' times: a running break allows only BreakEnd, running work allows BreakStart or
            ' WorkEnd, and otherwise only WorkStart. The steps after the open time do not set
            ' these times in this file.
            If result IsNot Nothing Then

                If result.BreakStartedAt.HasValue Then
                    result.PossibleActions = {StampingActions.BreakEnd}
                ElseIf result.WorkStartedAt.HasValue Then
                    result.PossibleActions = {StampingActions.BreakStart, StampingActions.WorkEnd}
                Else
                    result.PossibleActions = {StampingActions.WorkStart}
                End If

                ' Photo and name come from the employment lookup for every result, whichever step
                ' produced it.
                result.Foto = employmentInfo.EmployeeFoto
                result.Nickname = employmentInfo.EmployeeName

            End If

            Return result

        End Using

    End Function

    ''' <summary>
    ''' When the employment's default business and default department are both allowed, the answer
    ''' is only its default workplace and activity. Otherwise it tries, in order, an availability in
    ''' an allowed business and department, then the first workplace by SortId in an allowed
    ''' business and the default department with the default activity, and finally an availability
    ''' in any department of an allowed business.
    ''' </summary>
    Private Function GetStempeldatenAusEinsetzbarkeiten(context As Entities,
                                                        employmentUID As Guid,
                                                        businesses As IEnumerable(Of Guid),
                                                        departments As IEnumerable(Of Guid),
                                                        day As Date,
                                                        defaultWorkplaceUID As Guid,
                                                        defaultActivityUID As Guid,
                                                        employmentInfo As Employment) As StampData

        ' Schritt 1 - Check ob der default Betrieb und die default Abteilung
        '             in Frage kommen.
        '             Wenn JA:
        '               Check auf einen Stem_Buchung-Eintrag.
        '               Wenn dort einen Eintrag gefunden wird,
        '               dann wird der Tag nicht gestempelt, da er später in der
        '               Stempeluhr fehlen würde.
        '               Wenn kein Stem_Buchung-Eintrag vorhanden ist,
        '               dann wird einfach der Arbeitsplatz mit dem Einsetzbarkeitsdefault
        '               vorausgewählt und die Stempelzeit beginnt bei 0:00:00.
        ' Schritt 2 - wenn Schritt 1 kein Arbeitsplatz und keine Tätigkeit geliefert hat
        '             wird auf Basis einsetzbarer Betriebe geprüft:
        '             Wenn der Einsetzbarkeitsdefault noch zum Zuge kommt, 
        '             dann bei der Tätigkeit mit dem höchsten Kontingent anfangen.
        '             Wenn der Einsetzbarkeitsdefault nicht mehr zum Zuge kommt,
        '             dann bei dem betrieben mit dem höchsten Kontingent anfangen.
        '             Bei den Kontingent in der Einsetzbarkeit um die Kontingente
        '             in den (ggf. vorhandenen) Stempelbuchungen reduzieren.
        ' Schritt 3 - in Frage kommende Fremdeinsätze. Aber schon um die Kontingente
        '             in den (ggf. vorhandene) Stempelbuchungen reduzieren.

        ' Schritt 1
        '   Check ob der default Betrieb und die default Abteilung in Frage kommen
        Dim result As StampData = Nothing

        ' Without employment info none of the default checks can run.
        If employmentInfo Is Nothing Then Return Nothing

        ' Betrieb, Abteilung
        If businesses.Contains(employmentInfo.DefaultBusiness) AndAlso
           departments.Contains(employmentInfo.DefaultDepartment) Then

            ' Returned directly, so a Nothing from the default workplace check skips the
            ' availability searches of this method; the caller then moves on to its next step.
            Return GetStempeldatenAusStamm(context,
                                           employmentUID,
                                           businesses,
                                           departments)

        Else

            ' in Frage kommende Einsetzbarkeit
            Dim dayFrom As Date = day.Date
            result = GetStempeldatenAusEinsetzbarkeit(context,
                                                      day,
                                                      employmentUID,
                                                      businesses,
                                                      departments)

            ' Wenn kein Ergebnis zurück gekommen ist aber die default Abteilung
            ' noch in Frage kommt, ersten in Frage kommend Arbeitsplatz der
            ' default Arbeitsplatz
            If result Is Nothing AndAlso
               departments.Contains(employmentInfo.DefaultDepartment) Then

                ' Schritt 1b
                ' 1. Arbeitsplatz in der default Abteilung
                Dim workplace As Workplace = GetWorkplacesQuery(context).
                                                FirstOrDefault(Function(x) businesses.Contains(x.BusinessUID) AndAlso
                                                                           x.DepartmentUID = employmentInfo.DefaultDepartment)

                ' The first workplace is used even when the default activity is not found;
                ' Activity then stays Nothing.
                If workplace IsNot Nothing Then

                    ' 1. Mögliche Tätigkeit
                    Dim activity As Activity = GetActivitiesQuery(context).
                                                   FirstOrDefault(Function(x) x.ActivityUID = employmentInfo.DefaultActivity)

                    result = New StampData With {
                    .Activity = activity,
                    .BusinessName = workplace.BusinessName,
                    .BusinessUID = workplace.BusinessUID,
                    .DepartmentName = workplace.DepartmentName,
                    .DepartmentUID = workplace.DepartmentUID,
                    .EmploymentUID = employmentUID,
                    .WorkplaceName = workplace.Name,
                    .WorkplaceUID = workplace.WorkplaceUID}

                End If

            End If

            ' Last resort inside this step: an availability whose department lies outside the
            ' allowed list.
            If result Is Nothing Then

                Return GetFremdeinsatzAusEinsetzbarkeit(context,
                                                        day,
                                                        employmentUID,
                                                        departments,
                                                        businesses)


            Else

                Return result

            End If

        End If

    End Function

    ''' <summary>
    ''' Picks the first workplace by which of the two IDs are given. With neither, it uses the first
    ''' listed department, or Guid.Empty when the list is empty. With only one, it filters on that
    ''' one. With both, both must match.
    ''' </summary>
    Private Function GetFirstWorkplace(workplaces As IQueryable(Of Workplace),
                                       businessUID As Guid,
                                       departments As IEnumerable(Of Guid),
                                       departmentUID As Guid) As Workplace

        If businessUID = Guid.Empty AndAlso
           departmentUID = Guid.Empty Then

            Dim firstDepartment As Guid = departments.FirstOrDefault()
            Return workplaces.FirstOrDefault(Function(x) x.DepartmentUID = firstDepartment)

        ElseIf businessUID <> Guid.Empty AndAlso
           departmentUID = Guid.Empty Then

            Return workplaces.FirstOrDefault(Function(x) x.BusinessUID = businessUID)

        ElseIf departmentUID <> Guid.Empty AndAlso
               businessUID = Guid.Empty Then

            Return workplaces.FirstOrDefault(Function(x) x.DepartmentUID = departmentUID)

        Else

            Return workplaces.FirstOrDefault(Function(x) x.BusinessUID = businessUID AndAlso
                                                         x.DepartmentUID = departmentUID)

        End If

    End Function

    ''' <summary>
    ''' Stamp data for the caller-given workplace and activity. Returns Nothing only when the
    ''' workplace is not found; a missing activity leaves Activity as Nothing.
    ''' </summary>
    Private Function GetStandardStempeldaten(context As Entities,
                                             arbeitsplatz As Guid,
                                             taetigkeit As Guid,
                                             beschaeftigung As Guid) As StampData

        Dim modellUID As Guid = context.ADR_BeschäftigungenSet.
            First(Function(x) x.BeschäftigungUID = beschaeftigung).
            StempelmodellUID
        Dim workplace As Workplace = GetWorkplacesQuery(context).
            FirstOrDefault(Function(x) x.WorkplaceUID = arbeitsplatz)
        Dim activity As Activity = GetActivitiesQuery(context).
            FirstOrDefault(Function(x) x.ActivityUID = taetigkeit)

        ' Checked after both queries, so an unknown workplace still costs both lookups.
        If workplace Is Nothing Then Return Nothing

        Return New StampData With {
            .Activity = activity,
            .BusinessName = workplace.BusinessName,
            .BusinessUID = workplace.BusinessUID,
            .DepartmentName = workplace.DepartmentName,
            .DepartmentUID = workplace.DepartmentUID,
            .EmploymentUID = beschaeftigung,
            .WorkplaceName = workplace.Name,
            .WorkplaceUID = workplace.WorkplaceUID}

    End Function

    ''' <summary>
    ''' Loads every workplace into memory in SortId order. It prefers one in an allowed business and
    ''' department, and otherwise takes the first workplace at all, ignoring the filters, so the
    ''' result is Nothing only when no workplace exists.
    ''' </summary>
    Private Function GetFallbackStempeldaten(context As Entities,
                                             betriebe As IEnumerable(Of Guid),
                                             abteilungen As IEnumerable(Of Guid),
                                             beschaeftigung As Guid) As StampData

        Dim firstWorkplace As Workplace = Nothing

        Dim workplaces As List(Of Workplace) = GetWorkplacesQuery(context).ToList()

        firstWorkplace = workplaces.FirstOrDefault(Function(x) betriebe.Contains(x.BusinessUID) AndAlso
                                                               abteilungen.Contains(x.DepartmentUID))

        If firstWorkplace Is Nothing Then

            firstWorkplace = workplaces.Select(Function(x) x).FirstOrDefault()

        End If

        If firstWorkplace Is Nothing Then Return Nothing

        ' An assignment with Guid.Empty as business or department matches every business or
        ' department. The query has no ordering, so which matching activity comes first is up to
        ' the database; Activity is Nothing when none matches.
        Dim activity As Activity = (From x In context.FST_TätigkeitenZuordnungenSet
                                    Join y In context.FST_TätigkeitenSet On x.TätigkeitUID Equals y.TätigkeitUID
                                    Where (x.BetriebUID = Guid.Empty OrElse
                                           x.BetriebUID = firstWorkplace.BusinessUID) AndAlso
                                          (x.AbteilungUID = Guid.Empty OrElse
                                           x.AbteilungUID = firstWorkplace.DepartmentUID)
                                    Select New Activity With {
                                        .ActivityUID = y.TätigkeitUID,
                                        .Color = y.Farbe,
                                        .Name = y.Bezeichnung,
                                        .ShortName = y.Kürzel
                                    }).FirstOrDefault()

        Return New StampData With {
            .Activity = activity,
            .BusinessName = firstWorkplace.BusinessName,
            .BusinessUID = firstWorkplace.BusinessUID,
            .DepartmentName = firstWorkplace.DepartmentName,
            .DepartmentUID = firstWorkplace.DepartmentUID,
            .EmploymentUID = beschaeftigung,
            .WorkplaceName = firstWorkplace.Name,
            .WorkplaceUID = firstWorkplace.WorkplaceUID}

    End Function

    ''' <summary>
    ''' Unexecuted projection of all activities; callers add FirstOrDefault with their filter, so
    ''' only one row is fetched.
    ''' </summary>
    Private Function GetActivitiesQuery(context As Entities) As IQueryable(Of Activity)

        Return From x In context.FST_TätigkeitenSet
               Select New Activity With {
                    .ActivityUID = x.TätigkeitUID,
                    .Color = x.Farbe,
                    .Name = x.Bezeichnung,
                    .ShortName = x.Kürzel
                }

    End Function

#Region " Stamping actions "

    ''' <summary>
    ''' Starts a work time now: an open time row at the chosen workplace and activity, booked to the
    ''' day that the workplace's business and its day change give.
    ''' </summary>
    Private Sub StampWorkStart(information As StampingInformation)
        ' One timestamp serves as start, creation, change and status time, so these all agree on
        ' the row.
        Dim now = DateTime.Now
        Using context = _contextFactory()
            ' The booking day depends on the business that owns the chosen workplace, reached
            ' through the workplace row.
            Dim business = (From workplace In context.FST_ArbeitsplätzeSet
                            Join company In context.FST_BetriebeSet On workplace.BetriebUID Equals company.BetriebUID
                            Where workplace.ArbeitsplatzUID = information.WorkplaceUID
                            Select company.Tageswechsel, company.TageswechselTyp).FirstOrDefault()
            ' With no matching workplace the calendar date is used. Example: business day change
            ' 04:00, type j24von4bis4, now 03:10 on the 10th; dayChange is 04:00 on the 10th, so
            ' the time is booked on the 9th.
            Dim bookingDay = If(business Is Nothing, now.Date,
                                GetBuchungsdatum(now.Date.Add(business.Tageswechsel), CType(business.TageswechselTyp, HumanResourcesEnums.Tageswechseltypen), now))
            ' Guid.Empty as parent marks a work row; break rows carry the work row's ZeitUID
            ' instead.
            context.ADR_ZeitenSet.Add(NewTimeRow(information, now, bookingDay, Guid.Empty))
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Ends the open work time (and a break still running in it) now; the worked hours are the
    ''' stamped hours less the stamped breaks.
    ''' </summary>
    Private Sub StampWorkEnd(information As StampingInformation)
        Dim now = DateTime.Now
        Using context = _contextFactory()
            ' Needs the work row's UID in TimeUID. A missing UID, or a row that is no longer open,
            ' ends the call without changes.
            Dim time = GetOpenTimeRow(context, information)
            If time Is Nothing Then Return
            Dim openBreak = GetOpenBreakRow(context, time.ZeitUID)
            ' A running break is closed first so that its hours are already in Stempelpause when
            ' the net hours are computed below.
            If openBreak IsNot Nothing Then EndBreakRow(time, openBreak, information, now)
            time.ErfasstBis = now
            time.GerundetBis = now
            time.ErfasstStd = CalculateHours(time.ErfasstVon, now)
            ' Net hours are gross minus stamped breaks, kept at 0 or more. For example, 8.5 h
            ' stamped with 0.75 h of breaks gives 7.75. Math.Round here uses the default to-even
            ' midpoint rule, unlike CalculateHours.
            time.GerundetStd = Math.Max(0, Math.Round(time.ErfasstStd - time.Stempelpause, 2))
            time.Geht = True
            time.Offen = False
            time.TerminalUIDGeht = information.TerminalUID
            ' The end stamp's note is merged into the note already on the row rather than
            ' replacing it.
            time.Notiz = GetNote(information, time.Notiz)
            time.Geändert = now
            time.GeändertVonUID = information.UserUID
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>Starts a break in the open work time: an open break row under it.</summary>
    Private Sub StampBreakStart(information As StampingInformation)
        Dim now = DateTime.Now
        Using context = _contextFactory()
            ' ParentTimeUID is preferred when present and TimeUID is the fallback, so either can
            ' carry the work row's UID.
            Dim time = GetOpenTimeRow(context, If(information.ParentTimeUID, information.TimeUID))
            If time Is Nothing Then Return
            ' The break is booked on the work row's booking day, not on a day recomputed from now,
            ' so a break after the day change stays with its work time.
            Dim break = NewTimeRow(information, now, time.Buchungsdatum, time.ZeitUID)
            break.Pause = True
            ' Workplace and activity are copied from the work row, overriding the values
            ' NewTimeRow took from the request.
            break.ArbeitsplatzUID = time.ArbeitsplatzUID
            break.TätigkeitUID = time.TätigkeitUID
            context.ADR_ZeitenSet.Add(break)
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>Ends the running break of the open work time and adds it to the time's breaks.</summary>
    Private Sub StampBreakEnd(information As StampingInformation)
        Dim now = DateTime.Now
        Using context = _contextFactory()
            ' Unlike StampBreakStart, only TimeUID is read here, so it must hold the work row's
            ' UID.
            Dim time = GetOpenTimeRow(context, information)
            If time Is Nothing Then Return
            Dim openBreak = GetOpenBreakRow(context, time.ZeitUID)
            ' Without a running break there is nothing to end, and nothing is saved.
            If openBreak Is Nothing Then Return
            EndBreakRow(time, openBreak, information, now)
            context.SaveChanges()
        End Using
    End Sub

    Private Function GetOpenTimeRow(context As Entities, information As StampingInformation) As ADR_Zeiten
        ' ParentTimeUID is not consulted on this path.
        Return If(information.TimeUID.HasValue, GetOpenTimeRow(context, information.TimeUID), Nothing)
    End Function

    Private Function GetOpenTimeRow(context As Entities, timeUID As Guid?) As ADR_Zeiten
        If Not timeUID.HasValue Then Return Nothing
        Dim id = timeUID.Value
        ' Only an open, non-cancelled work row qualifies; break rows are excluded, so a break's
        ' UID finds nothing.
        Return context.ADR_ZeitenSet.FirstOrDefault(Function(x) x.ZeitUID = id AndAlso x.Offen AndAlso Not x.Pause AndAlso Not x.Storno)
    End Function

    Private Function GetOpenBreakRow(context As Entities, timeUID As Guid) As ADR_Zeiten
        ' If several open breaks exist under one work row, FirstOrDefault returns an arbitrary one
        ' of them.
        Return context.ADR_ZeitenSet.FirstOrDefault(Function(x) x.ParentUID = timeUID AndAlso x.Pause AndAlso x.Offen AndAlso Not x.Storno)
    End Function

    ''' <summary>
    ''' Closes the break and adds its unrounded hours to three totals on the work row. It does not
    ''' save; the caller's SaveChanges writes both rows together.
    ''' </summary>
    Private Sub EndBreakRow(time As ADR_Zeiten, break As ADR_Zeiten, information As StampingInformation, now As DateTime)
        break.ErfasstBis = now
        break.GerundetBis = now
        break.ErfasstStd = CalculateHours(break.ErfasstVon, now)
        break.GerundetStd = break.ErfasstStd
        break.Offen = False
        break.TerminalUIDGeht = information.TerminalUID
        ' All three totals grow by the same stamped hours, so they stay in step for breaks ended
        ' here.
        time.Stempelpause += break.ErfasstStd
        time.GerundetStempelpause += break.ErfasstStd
        time.Pausendauer += break.ErfasstStd
    End Sub

    ''' <summary>
    ''' Builds an open row that starts now; the caller decides its booking day and parent. An empty
    ''' activity UID is stored as Nothing, and the note is the request's note capped at 255
    ''' characters.
    ''' </summary>
    Private Function NewTimeRow(information As StampingInformation, now As DateTime, bookingDay As Date, parentUID As Guid) As ADR_Zeiten
        Return New ADR_Zeiten With {
            .ZeitUID = Guid.NewGuid(),
            .ParentUID = parentUID,
            .Buchungsdatum = bookingDay,
            .ArbeitsplatzUID = information.WorkplaceUID,
            .TätigkeitUID = If(information.ActivityUID = Guid.Empty, CType(Nothing, Guid?), information.ActivityUID),
            .BeschäftigungUID = information.EmploymentUID,
            .PlanUID = information.PlanUID,
            .Kommt = True,
            .Offen = True,
            .ErfasstVon = now,
            .GerundetVon = now,
            .TerminalUIDKommt = information.TerminalUID,
            .Notiz = GetNote(information, Nothing),
            .Status = information.State,
            .StatusBenutzerUID = information.UserUID,
            .StatusDate = now,
            .Erstellt = now,
            .ErstelltVonUID = information.UserUID,
            .Geändert = now,
            .GeändertVonUID = information.UserUID}
    End Function

#End Region

#Region " Stamp data "

    ''' <summary>
    ''' Unexecuted query of the workplaces with the names of their business and department.
    ''' </summary>
    Private Function GetWorkplacesQuery(context As Entities) As IQueryable(Of Workplace)
        ' The inner joins drop workplaces whose business or department row is missing. The order
        ' by SortId makes every FirstOrDefault over this query pick the lowest SortId.
        Return From x In context.FST_ArbeitsplätzeSet
               Join business In context.FST_BetriebeSet On x.BetriebUID Equals business.BetriebUID
               Join department In context.FST_AbteilungenSet On x.AbteilungUID Equals department.AbteilungUID
               Order By x.SortId
               Select New Workplace With {
                   .WorkplaceUID = x.ArbeitsplatzUID,
                   .Name = x.Bezeichnung,
                   .BusinessUID = x.BetriebUID,
                   .BusinessName = business.Bezeichnung,
                   .DepartmentUID = x.AbteilungUID,
                   .DepartmentName = department.Bezeichnung}
    End Function

    ''' <summary>Stamp data at a workplace, or Nothing for a workplace that is not found.</summary>
    Private Function GetStampData(context As Entities, employmentUID As Guid, workplaceUID As Guid, activityUID As Guid?) As StampData
        Dim workplace = GetWorkplacesQuery(context).FirstOrDefault(Function(x) x.WorkplaceUID = workplaceUID)
        If workplace Is Nothing Then Return Nothing
        ' A missing activity becomes Guid.Empty so the query compares plain Guids; Activity is
        ' Nothing when no activity matches.
        Dim activityId = activityUID.GetValueOrDefault()
        Return New StampData With {
            .Activity = GetActivitiesQuery(context).FirstOrDefault(Function(x) x.ActivityUID = activityId),
            .BusinessName = workplace.BusinessName,
            .BusinessUID = workplace.BusinessUID,
            .DepartmentName = workplace.DepartmentName,
            .DepartmentUID = workplace.DepartmentUID,
            .EmploymentUID = employmentUID,
            .WorkplaceName = workplace.Name,
            .WorkplaceUID = workplace.WorkplaceUID}
    End Function

    ''' <summary>
    ''' Fall 1: the employment's open work time, with the start of a break still running in it.
    ''' </summary>
    Private Function GetOffeneZeit(context As Entities, employmentUID As Guid) As StampData
        ' If several work rows are open, the one started last wins.
        Dim time = context.ADR_ZeitenSet.Where(Function(x) x.BeschäftigungUID = employmentUID AndAlso x.Offen AndAlso Not x.Pause AndAlso Not x.Storno).
            OrderByDescending(Function(x) x.ErfasstVon).FirstOrDefault()
        ' A row without a workplace cannot produce stamp data, so the cascade continues with the
        ' plans.
        If time Is Nothing OrElse Not time.ArbeitsplatzUID.HasValue Then Return Nothing
        Dim result = GetStampData(context, employmentUID, time.ArbeitsplatzUID.Value, time.TätigkeitUID)
        If result Is Nothing Then Return Nothing
        Dim openBreak = GetOpenBreakRow(context, time.ZeitUID)
        result.TimeUID = time.ZeitUID
        result.PlanUID = time.PlanUID
        result.WorkStartedAt = time.ErfasstVon
        ' Stays Nothing when no break is running, which makes BreakStart and WorkEnd the offered
        ' actions.
        result.BreakStartedAt = openBreak?.ErfasstVon
        Return result
    End Function

    ''' <summary>
    ''' Fall 2: the employment's plan in an allowed business and department that starts nearest to
    ''' day, within deltaPlan hours of it, and that has no time stamped yet.
    ''' </summary>
    Private Function GetPlandaten(context As Entities, employmentUID As Guid, day As Date, deltaPlan As Integer,
                                  businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As StampData
        ' The window is deltaPlan hours either side of day; for example, 08:00 with deltaPlan 2
        ' accepts plans starting from 06:00 to 10:00.
        Dim earliest = day.AddHours(-deltaPlan)
        Dim latest = day.AddHours(deltaPlan)
        ' Materialised lists let Contains translate into an IN filter in the database query.
        Dim businessIds = businesses.ToList()
        Dim departmentIds = departments.ToList()
        Dim plans = (From plan In context.PläneSet
                     Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                     Where plan.BeschäftigungUID = employmentUID AndAlso plan.Von IsNot Nothing AndAlso
                           plan.Von >= earliest AndAlso plan.Von <= latest AndAlso
                           businessIds.Contains(workplace.BetriebUID) AndAlso departmentIds.Contains(workplace.AbteilungUID) AndAlso
                           Not context.ADR_ZeitenSet.Any(Function(x) x.PlanUID = plan.PlanUID AndAlso Not x.Storno)
                     Select plan).ToList()
        ' Distance is measured in memory. With day 08:00, plans at 07:30 and 09:00 are 30 and 60
        ' minutes away, so 07:30 wins; on a tie, the stable OrderBy keeps the query order.
        Dim nearest = plans.OrderBy(Function(x) Math.Abs((x.Von.Value - day).TotalMinutes)).FirstOrDefault()
        If nearest Is Nothing Then Return Nothing
        Dim result = GetStampData(context, employmentUID, nearest.ArbeitsplatzUID, nearest.TätigkeitUID)
        If result Is Nothing Then Return Nothing
        result.PlanUID = nearest.PlanUID
        result.PlanStart = nearest.Von
        result.PlanEnd = nearest.Bis
        ' Missing plan hours or break become 0.
        result.PlanHours = If(nearest.Stunden, 0)
        result.PlanBreak = If(nearest.Pause, 0)
        result.PlanNote = nearest.Notiz
        Return result
    End Function

    ''' <summary>The employment's default workplace and activity, where the workplace is allowed.</summary>
    Private Function GetStempeldatenAusStamm(context As Entities, employmentUID As Guid,
                                             businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As StampData
        ' First throws when the employment row is missing.
        Dim employment = context.ADR_BeschäftigungenSet.First(Function(x) x.BeschäftigungUID = employmentUID)
        Dim result = GetStampData(context, employmentUID, employment.StammarbeitsplatzUID, employment.StammtätigkeitUID)
        ' The default workplace counts only when its business and department are both in the
        ' allowed lists.
        If result Is Nothing OrElse Not businesses.Contains(result.BusinessUID) OrElse Not departments.Contains(result.DepartmentUID) Then Return Nothing
        Return result
    End Function

    ''' <summary>
    ''' The availability of the employment on the day's weekday in an allowed business and
    ''' department with the highest priority.
    ''' </summary>
    Private Function GetStempeldatenAusEinsetzbarkeit(context As Entities, day As Date, employmentUID As Guid,
                                                      businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As StampData
        Return GetAvailabilityStampData(context, day, employmentUID, businesses, departments)
    End Function

    ''' <summary>
    ''' An assignment elsewhere: the availability on the day's weekday with the highest priority in
    ''' any allowed business.
    ''' </summary>
    Private Function GetFremdeinsatzAusEinsetzbarkeit(context As Entities, day As Date, employmentUID As Guid,
                                                      departments As IEnumerable(Of Guid), businesses As IEnumerable(Of Guid)) As StampData
        ' Passing Nothing for departments removes the department filter in
        ' GetAvailabilityStampData.
        Return GetAvailabilityStampData(context, day, employmentUID, businesses, Nothing)
    End Function

    ''' <summary>
    ''' Filters availabilities by employment and business, and by department unless the department
    ''' list is Nothing. It orders them by ascending Priorität and takes the first one flagged for
    ''' the day's weekday.
    ''' </summary>
    Private Function GetAvailabilityStampData(context As Entities, day As Date, employmentUID As Guid,
                                              businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As StampData
        Dim businessIds = businesses.ToList()
        Dim anyDepartment = departments Is Nothing
        ' A Nothing list is replaced by an empty one so the query has a list to reference,
        ' although anyDepartment already bypasses it.
        Dim departmentIds = If(departments, {}).ToList()
        Dim availability = context.ADR_EinsetzbarkeitenSet.
            Where(Function(x) x.BeschäftigungUID = employmentUID AndAlso businessIds.Contains(x.BetriebUID) AndAlso
                              (anyDepartment OrElse departmentIds.Contains(x.AbteilungUID))).
            OrderBy(Function(x) x.Priorität).ToList().
            FirstOrDefault(Function(x) {x.So, x.Mo, x.Di, x.Mi, x.Do, x.Fr, x.Sa}(day.DayOfWeek))
        If availability Is Nothing Then Return Nothing
        Return GetStampData(context, employmentUID, availability.ArbeitsplatzUID, availability.TätigkeitUID)
    End Function

#End Region


End Class
End Namespace
