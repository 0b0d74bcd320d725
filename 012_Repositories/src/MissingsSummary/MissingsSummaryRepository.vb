' Builds a per-employment absence and vacation summary for a date range. GetMissingsSummary opens
' one context and runs three steps on it in order: GetEmployments loads the matching employments
' with their organisational data into a list. SetMissings and SetBudgetHours then write counts and
' totals onto those same objects in place. The list is the only state the steps share, so it must
' be loaded first and filled before the context is disposed. The save and clear members have empty
' bodies, since the shown code only reads.
Imports Lorvator.DataComponents.Repositories
Imports Lorvator.DataModels.HumanResources
Imports Lorvator.DataComponents
Imports Models.MissingsSummary
Imports System.Data.Entity

Namespace MissingsSummary

    <RepositoryComponent>
    Partial Public Class MissingsSummaryRepository
        Implements IMissingsSummaryRepository
        Implements IDataComponent

        ''' <summary>
        ''' Invoked once per GetMissingsSummary call, so each call works on its own context and
        ''' disposes it at the end.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Only stores the factory; no context or connection is created until a summary is
        ''' requested.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))

            Me._contextFactory = contextFactory

        End Sub


        ''' <summary>
        ''' The filters go only to GetEmployments, while the date range is passed to all three
        ''' steps. The result is a fully materialised list, so it stays usable after the context is
        ''' disposed.
        ''' </summary>
        Public Function GetMissingsSummary(startDate As Date, endDate As Date, filterEmploymentPeriod As Boolean, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), employmentCategories As IEnumerable(Of HumanResourcesEnums.MitarbeiterKategorie), employmentStates As IEnumerable(Of HumanResourcesEnums.Beschäftigungsstatus)) As IList(Of EmploymentMissingsSummary) Implements IMissingsSummaryRepository.GetMissingsSummary

            ' Using disposes the context, and with it the manually opened connection, even if one
            ' of the steps throws.
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                context.Database.Connection.Open() 'Verbindung manuell öffnen, da bei der Verbindung zur DB der NoLock Befehl geschickt werden soll

                ' GetEmployments ends in ToList, so the objects exist in memory and the next two
                ' steps can change them directly.
                Dim employments As IList(Of EmploymentMissingsSummary) = Me.GetEmployments(context, startDate, endDate, filterEmploymentPeriod, businessIds, departmentIds, employmentCategories, employmentStates)
                ' SetMissings and SetBudgetHours write disjoint properties, so either can run
                ' first, but both need the list from the previous line.
                Me.SetMissings(context, employments, startDate, endDate)
                Me.SetBudgetHours(context, employments, startDate, endDate)

                Return employments
            End Using

        End Function


        ''' <summary>
        ''' The employments of the home businesses and departments, categories and states (a missing
        ''' list matches nothing), with their company, business, department and workplace; with
        ''' filterEmploymentPeriod only those employed at some time between startDate and endDate.
        ''' </summary>
        Private Function GetEmployments(context As Entities, startDate As Date, endDate As Date, filterEmploymentPeriod As Boolean, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), employmentCategories As IEnumerable(Of HumanResourcesEnums.MitarbeiterKategorie), employmentStates As IEnumerable(Of HumanResourcesEnums.Beschäftigungsstatus)) As IList(Of EmploymentMissingsSummary)
            ' The filters become lists so they can be used with Contains inside the query. Enum
            ' values are cast to Integer to match the employment columns they are compared with.
            Dim businesses = If(businessIds, {}).ToList()
            Dim departments = If(departmentIds, {}).ToList()
            Dim categories = If(employmentCategories, {}).Select(Function(x) CInt(x)).ToList()
            Dim states = If(employmentStates, {}).Select(Function(x) CInt(x)).ToList()
            ' Employee, business and department are inner joins, so an employment missing any of
            ' them is dropped. Workplace and company are left joins, which is why their names can
            ' be Nothing and WorkplaceSortId falls back to 0. The period test is an overlap check
            ' with an empty Von or Bis treated as open. For example, an employment from 1 March to
            ' 30 June is kept for a range from 1 June to 31 December. Employments marked Storno
            ' are always excluded.
            Return (From employment In context.ADR_BeschäftigungenSet
                    Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                    Join business In context.FST_BetriebeSet On employment.StammbetriebUID Equals business.BetriebUID
                    Join department In context.FST_AbteilungenSet On employment.StammabteilungUID Equals department.AbteilungUID
                    Group Join workplace In context.FST_ArbeitsplätzeSet On employment.StammarbeitsplatzUID Equals workplace.ArbeitsplatzUID Into workplaces = Group
                    From workplace In workplaces.DefaultIfEmpty()
                    Group Join company In context.FST_FirmenSet On employment.FirmaUID Equals company.FirmaUID Into companies = Group
                    From company In companies.DefaultIfEmpty()
                    Where Not employment.Storno AndAlso businesses.Contains(employment.StammbetriebUID) AndAlso departments.Contains(employment.StammabteilungUID) AndAlso
                          categories.Contains(employment.Mitarbeiterkategorie) AndAlso states.Contains(employment.Status) AndAlso
                          (Not filterEmploymentPeriod OrElse ((employment.Von Is Nothing OrElse employment.Von <= endDate) AndAlso (employment.Bis Is Nothing OrElse employment.Bis >= startDate)))
                    Select New EmploymentMissingsSummary With {
                        .EmploymentId = employment.BeschäftigungUID,
                        .EmploymentName = employee.Rufname,
                        .EmploymentSortId = employment.SortId,
                        .CompanyId = employment.FirmaUID,
                        .CompanyName = company.Bezeichnung,
                        .BusinessId = business.BetriebUID,
                        .BusinessName = business.Bezeichnung,
                        .BusinessStreet = business.Straße,
                        .BusinessCity = business.Ort,
                        .BusinessPostcode = business.PLZ,
                        .BusinessSortId = business.SortId,
                        .DepartmentId = department.AbteilungUID,
                        .DepartmentName = department.Bezeichnung,
                        .WorkplaceId = employment.StammarbeitsplatzUID,
                        .WorkplaceName = workplace.Bezeichnung,
                        .WorkplaceSortId = If(workplace Is Nothing, 0, workplace.SortId)}).ToList()
        End Function

        ''' <summary>
        ''' Runs two queries covering all employments, one for approved absences and one for yearly
        ''' vacation data, then matches the rows to each employment in memory.
        ''' </summary>
        Private Sub SetMissings(context As Entities, employments As IEnumerable(Of EmploymentMissingsSummary), startDate As Date, endDate As Date)

            ' Returns early on an empty list, so no query is sent with an empty ID set.
            If employments Is Nothing OrElse employments.Count = 0 Then Return

            ' A deferred projection over the list; it is used inside both queries and becomes the
            ' ID filter there.
            Dim employmentIds As IEnumerable(Of Guid) = employments.Select(Function(s) s.EmploymentId)

            'Fehlzeiten abfragen
            Dim missings = context.ADR_FehlzeitenSet _
                                  .Where(Function(missing) employmentIds.Contains(missing.BeschäftigungUID) _
                                                           AndAlso missing.StartDatum >= startDate _
                                                           AndAlso missing.StartDatum <= endDate _
                                                           AndAlso missing.Status = HumanResourcesEnums.FehlzeitenStatus.Genehmigt) _
                                  .Select(Function(missing) New With {missing.FehlzeitUID,
                                                                      .Typ = CType(missing.FST_Fehlgründe.Typ, HumanResourcesEnums.FehlgrundTyp),
                                                                      missing.BeschäftigungUID}) _
                                  .ToList()

            ' Only the calendar years are used, so every year the range touches is loaded. A range
            ' from mid-November to mid-February gets the rows of both years.
            Dim startYear As Integer = startDate.Year
            Dim endYear As Integer = endDate.Year

            'Beschäftigungsjahresdaten abfragen
            Dim yearVacationSummaries = context.ADR_BeschäftigungsjahresdatenSet _
                                               .Where(Function(yearData) employmentIds.Contains(yearData.BeschäftigungUID) _
                                                                         AndAlso yearData.Jahr >= startYear _
                                                                         AndAlso yearData.Jahr <= endYear) _
                                               .Select(Function(yearData) New With {yearData.BeschäftigungUID,
                                                                                    yearData.AnzahlUrlaubstage,
                                                                                    yearData.Resturlaub,
                                                                                    yearData.Verfallen,
                                                                                    yearData.Jahr}) _
                                               .ToList()

            ' The day totals are counts of approved absence records whose start date falls in the
            ' range, not sums of any duration.
            For Each employment In employments

                '  Existiert die Beschäftigung (Zeitraum) sind Daten vorhanden, daher ist laut Zeitraum sicher, dass die Gleichung passt

                'Fehlzeiten aufzählen
                Dim employmentMissings = missings.Where(Function(s) s.BeschäftigungUID = employment.EmploymentId)
                ' MissingDays counts records of every absence type, while the next three lines
                ' each count one type only.
                employment.MissingDays = employmentMissings.Count
                employment.SickDays = employmentMissings.Where(Function(s) s.Typ = HumanResourcesEnums.FehlgrundTyp.Krankenstand).Count
                employment.VacationDays = employmentMissings.Where(Function(s) s.Typ = HumanResourcesEnums.FehlgrundTyp.Urlaub).Count
                employment.FurtherMissingDays = employmentMissings.Where(Function(s) s.Typ = HumanResourcesEnums.FehlgrundTyp.sonstigeAbsenz).Count

                'Ggf. fehlende Jahresurlaubssummen auffüllen
                For Each yearVacationSummary In yearVacationSummaries.Where(Function(s) s.BeschäftigungUID = employment.EmploymentId).OrderBy(Function(s) s.Jahr)

                    ' Only the first and last year are clipped to the range; any year in between
                    ' runs from 1 January to 31 December. For example, with a range from 1 July to
                    ' 31 December in one year, the period is 184 days. An entitlement of 25 days
                    ' gives 25 / 365 * 184 = 12.60, doubled 25.2, rounded 25, halved 12.5.
                    Dim yearStartDate As Date = If(yearVacationSummary.Jahr > startYear, New Date(yearVacationSummary.Jahr, 1, 1), startDate) 'Startdatum ermitteln
                    ' The divisor is always 365, so a full leap year of 366 days gives 25 / 365 *
                    ' 366 = 25.07, which still rounds to 25.0. The carry-over of Resturlaub minus
                    ' Verfallen is added for every year row, so a range over two years adds both
                    ' carry-overs.
                    Dim yearEndDate As Date = If(yearVacationSummary.Jahr < endYear, New Date(yearVacationSummary.Jahr, 12, 31), endDate) 'Enddatum ermitteln
                    ' The end day is counted, so a full year from 1 Jan to 31 Dec gives 365
                    ' days, and a range that starts and ends on the same day gives 1.
                    Dim yearDaysCount As Integer = CInt(yearEndDate.Subtract(yearStartDate).TotalDays) + 1 'Zeitraum ermitteln

                    'Übertrag hinzufügen
                    employment.PreviousYearVacationDays += yearVacationSummary.Resturlaub - yearVacationSummary.Verfallen

                    'Hinzutretenden Anspruch berechnen (genau) -> Ausgangswert x Tage/365, auf halbe Tage gerundet
                    Dim dueVactionDays As Double = (yearVacationSummary.AnzahlUrlaubstage / 365 * yearDaysCount) 'Genauer Wert, hier ermittelt das Sytem je nach Zeitraum den Anspruch. Daher wird er nicht gerundet!
                    ' Each year is rounded to half days before it is added. For example, 25 days
                    ' over a full year gives 25 / 365 * 365 = 25.0, doubled 50.0, rounded 50,
                    ' halved 25.0. Both vacation totals are added to, so any value already on the
                    ' object is kept.
                    employment.DueVacationDays += Math.Round(dueVactionDays * 2, MidpointRounding.AwayFromZero) / 2

                Next

            Next

        End Sub


        ''' <summary>
        ''' Sums the planned hours and days per employment in one grouped query. The results are put
        ''' into a dictionary keyed by employment ID for lookup.
        ''' </summary>
        Private Sub SetBudgetHours(context As Entities, employments As IEnumerable(Of EmploymentMissingsSummary), startDate As Date, endDate As Date)

            ' Same guard as in SetMissings: no query is run for an empty list.
            If employments Is Nothing OrElse employments.Count = 0 Then Return

            ' Used as the Contains filter inside the grouped query below.
            Dim employmentIds As IEnumerable(Of Guid) = employments.Select(Function(s) s.EmploymentId)

            ' Here endDate is included, as in the absence query, so a planned entry on
            ' endDate is summed.
            Dim budgetHoursByEmployment = (From employment In context.ADR_BeschäftigungenSet
                               Let employmentBudgetHours = employment.ADR_Sollzeiten
                               From sz In employmentBudgetHours
                               Where sz.Datum >= startDate AndAlso sz.Datum <= endDate AndAlso employmentIds.Contains(employment.BeschäftigungUID)
                               Group By employment.BeschäftigungUID Into Group
                               Select EmploymentId = BeschäftigungUID,
                                      BudgetHours = Group.Sum(Function(x) x.sz.SollStunden),
                                      BudgetDays = Group.Sum(Function(x) x.sz.SollTage)) _
                              .ToDictionary(Function(k) k.EmploymentId, Function(v) v)

            ' Employments with no planned entries in the range are absent from the dictionary and
            ' keep their current BudgetDays and BudgetHours.
            For Each employment In employments
                If budgetHoursByEmployment.ContainsKey(employment.EmploymentId) Then
                    employment.BudgetDays = budgetHoursByEmployment(employment.EmploymentId).BudgetDays
                    employment.BudgetHours = budgetHoursByEmployment(employment.EmploymentId).BudgetHours
                End If
            Next

        End Sub

        ''' <summary>
        ''' Both SaveChanges overloads and ClearChanges have empty bodies. The repository keeps no
        ''' pending changes, and its context lives only inside GetMissingsSummary.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges

            'nicht benötigt

        End Sub

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges

            'nicht benötigt

        End Sub

        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges

            'nicht benötigt

        End Sub

        Private Class EmploymentYearVacationSummary

            Public Property EmploymentId As Guid 'Beschäftigung ID

            Public Property DueVacationDays As Double 'Anspruchstage

            Public Property PreviousYearVacationDays As Double 'Übertrag

        End Class

    End Class


End Namespace
