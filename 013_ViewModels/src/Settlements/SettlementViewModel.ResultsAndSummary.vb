' Fills the settlement view model's detail lists, per-day employment grid and batch summary from
' model results and the selected settlement. SetResultData shows either everything a result used
' or only the entries for the selected day, depending on _resultsSelection. SetEmploymentDayData
' builds the day grid in a fixed order: worktime rows first, then absences merged onto them, then
' empty rows for uncovered days in the batch interval. GetSummary joins distinct usage counts
' taken from the results with valid counts fetched for the batch. The property setters raise
' change notification only when the value actually changes.
Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Settlements
Imports ViewModels.Settlements.Commands

Namespace Settlements
Partial Public Class SettlementViewModel
    Inherits ViewModelBase


#Region "Fields"
#End Region


    ''' <summary>
    ''' A null result empties all seven lists. Otherwise the lists are rebuilt for the current
    ''' selection mode, each sorted so the views get a stable order.
    ''' </summary>
    Private Sub SetResultData(result As ModelResult)

        If result Is Nothing Then
            _modelAbsences = {}
            _modelBookings = {}
            _modelCompensations = {}
            _modelPerformances = {}
            _modelWorktimes = {}
            _modelSettlementSources = {}
            _modelWageElements = {}
            Return
        End If

        ' Any other selection value leaves the lists as they were.
        Select Case _resultsSelection
            Case ModelResultSelections.SelectedEmployment
                _modelAbsences = result.UsedAbsences.OrderBy(Function(x) x.AbsenceDay).ToList()
                _modelBookings = result.UsedBookings.OrderBy(Function(x) x.Day).ToList()
                _modelCompensations = result.UsedCompensations.OrderBy(Function(x) x.Day).ToList()
                _modelWorktimes = result.UsedWorktimes.OrderBy(Function(x) x.Day).ThenBy(Function(x) x.TimeStart).ToList()
                _modelPerformances = result.UsedPerformances.OrderBy(Function(x) x.TypeName).ToList()
                _modelSettlementSources = result.UsedSettlementSources.OrderBy(Function(x) x.SourceModelName).ThenBy(Function(x) x.BatchName).ToList()
                _modelWageElements = result.UsedWageElements.OrderBy(Function(x) x.WageElementSortId).ThenBy(Function(x) x.WageElementName).ToList()

            Case ModelResultSelections.SelectedDay
                SetResultDataForDay(result)
        End Select

    End Sub

    ''' <summary>
    ''' With no selected day, all lists are emptied. Otherwise absences, bookings, compensations,
    ''' worktimes and performances keep only entries whose day equals the selected day exactly.
    ''' Settlement sources and wage elements are not filtered by day; they are the whole result's
    ''' lists, only sorted.
    ''' </summary>
    Private Sub SetResultDataForDay(result As ModelResult)

        If _selectedDayData Is Nothing Then
            _modelAbsences = {}
            _modelBookings = {}
            _modelCompensations = {}
            _modelWorktimes = {}
            _modelPerformances = {}
            _modelSettlementSources = {}
            _modelWageElements = {}

            Return
        End If

        Dim selectedDay = _selectedDayData.Day

        _modelAbsences = (From absence In result.UsedAbsences
                          Where absence.AbsenceDay = selectedDay).ToList()

        _modelBookings = (From booking In result.UsedBookings
                          Where booking.Day = selectedDay).ToList()

        _modelCompensations = (From compensation In result.UsedCompensations
                               Where compensation.Day = selectedDay).ToList()

        _modelWorktimes = (From worktime In result.UsedWorktimes
                           Where worktime.Day = selectedDay).OrderBy(Function(x) x.TimeStart).ToList()

        _modelPerformances = (From performances In result.UsedPerformances
                              Where performances.Day = selectedDay).OrderBy(Function(x) x.TypeName).ToList()

        _modelSettlementSources = result.UsedSettlementSources.OrderBy(Function(x) x.SourceModelName).ThenBy(Function(x) x.BatchName).ToList()

        _modelWageElements = result.UsedWageElements.OrderBy(Function(x) x.WageElementSortId).ThenBy(Function(x) x.WageElementName).ToList()

    End Sub


    ''' <summary>
    ''' Calls must stay in this order. AddAbsenceDays merges onto rows that AddWorktimeDays created,
    ''' and FillMissingDays must run last so it adds rows only for days with nothing else. The
    ''' notification is raised in both branches, so clearing also refreshes the grid.
    ''' </summary>
    Private Sub SetEmploymentDayData()

        If _selectedSettlement Is Nothing Then
            _employmentData = {}
        Else
            ' The capacity is only a size hint: the whole days between interval start and end, so
            ' an interval from day 1 to day 31 reserves 30.
            Dim days = New List(Of EmploymentDayData)((_selectedBatch.IntervalEnd - _selectedBatch.IntervalStart).Days)

            AddWorktimeDays(days)

            AddAbsenceDays(days)

            FillMissingDays(days)

            ' Several worktimes on one day appear in start order.
            _employmentData = days.OrderBy(Function(day) day.Day).ThenBy(Function(day) day.WorkStart).ToList()
        End If

        OnPropertyChanged("EmploymentDayData")

    End Sub

    ''' <summary>
    ''' Adds one row per worktime, keyed by the date part of its start, so a shift that crosses
    ''' midnight is listed under its start day. Two worktimes on the same day give two rows.
    ''' </summary>
    Private Sub AddWorktimeDays(days As List(Of EmploymentDayData))

        For Each wt In _selectedSettlement.Worktimes.OrderBy(Function(x) x.WorkStart)

            days.Add(New EmploymentDayData With
                     {.Break = wt.Break,
                         .Day = wt.WorkStart.Date,
                         .State = wt.State,
                         .TimeId = wt.Id,
                         .WorkedHours = wt.WorkedHours,
                         .WorkEnd = wt.WorkEnd,
                         .WorkStart = wt.WorkStart})

        Next

    End Sub


    Private Sub AddAbsenceDays(days As List(Of EmploymentDayData))

        For Each absence In _selectedSettlement.Absences

            ' If the day has several worktime rows, the absence goes onto the first one, which is
            ' the earliest because worktimes were added in start order. A second absence on the
            ' same day finds that row and overwrites the first absence's fields.
            Dim day = days.FirstOrDefault(Function(x) x.Day = absence.Day)

            If day Is Nothing Then
                day = New EmploymentDayData With
                          {.AbsenceId = absence.Id,
                              .AbsenceTypeColor = absence.TypeColor,
                              .AbsenceTypeShortname = absence.TypeShortname,
                              .Day = absence.Day}

                days.Add(day)

            Else
                day.AbsenceId = absence.Id
                day.AbsenceTypeColor = absence.TypeColor
                day.AbsenceTypeShortname = absence.TypeShortname

            End If

        Next

    End Sub


    Private Sub FillMissingDays(days As List(Of EmploymentDayData))

        ' A set of the days already present makes each check a constant-time lookup.
        Dim existingDays = New HashSet(Of Date)(days.Select(Function(x) x.Day))

        Dim day = _selectedBatch.IntervalStart.Date
        ' Both ends are inclusive. For example, with an interval from day 1 to day 3 and rows only
        ' for day 2, rows are added for days 1 and 3.
        While day <= _selectedBatch.IntervalEnd

            If Not existingDays.Contains(day) Then
                days.Add(New EmploymentDayData With {.Day = day})
            End If

            day = day.AddDays(1)
        End While

    End Sub

    Public Property EmploymentSummary As EmploymentSummary
        Get
            Return _employmentSummary
        End Get
        Private Set(value As EmploymentSummary)
            ' Assignment happens only inside the class; an unchanged value raises no notification.
            If Equals(_employmentSummary, value) Then Return
            _employmentSummary = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property ModelResultsSummary As IEnumerable(Of ModelResultSummary)
        Get
            Return _modelResultSummary
        End Get
        Private Set(value As IEnumerable(Of ModelResultSummary))
            If Equals(_modelResultSummary, value) Then Return
            _modelResultSummary = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Settlement and result counts fall back to 0 when their lists are null. The summary and the
    ''' per-model list go back together, so the caller can assign both properties.
    ''' </summary>
    Private Function GetSummary(batch As Batch, settlements As IList(Of Settlement), results As List(Of ModelResult)) As Tuple(Of EmploymentSummary, IList(Of ModelResultSummary))
        Dim summary = New EmploymentSummary With {
                .UsedEmployments = If(settlements Is Nothing, 0, settlements.Count),
                .TotalSettlements = If(results?.Count, 0)}

        Dim summaryList = SetEmploymentSummaryResultCounts(results, summary)
        SetEmploymentSummyValidCounts(batch, summary)

        Return New Tuple(Of EmploymentSummary, IList(Of ModelResultSummary))(summary, summaryList)
    End Function

    ''' <summary>
    ''' The sets count each absence and worktime id once, even when several results used it. Results
    ''' are grouped by ModelId: TimesUsed counts the results for a model and TotalValue sums their
    ''' FactoredValue. A null list returns an empty list and leaves the used counts unset.
    ''' </summary>
    Private Function SetEmploymentSummaryResultCounts(results As List(Of ModelResult), summary As EmploymentSummary) As IList(Of ModelResultSummary)
        If results Is Nothing Then Return {}

        Dim absences = New HashSet(Of Guid)()
        Dim worktimes = New HashSet(Of Guid)()
        Dim modelDic = New Dictionary(Of Guid, ModelResultSummary)
        Dim modelResult As ModelResultSummary = Nothing

        For ic = 0 To results.Count - 1
            Dim r = results(ic)

            For absIndex = 0 To r.UsedAbsences.Count - 1
                absences.Add(r.UsedAbsences(absIndex).AbsenceId)
            Next

            For wtindex = 0 To r.UsedWorktimes.Count - 1
                worktimes.Add(r.UsedWorktimes(wtindex).TimeId)
            Next

            If Not modelDic.TryGetValue(r.ModelId, modelResult) Then
                modelResult = New ModelResultSummary With {
                        .ModelId = r.ModelId,
                        .ModelColor = If(r.ModelColor = -1, r.ModelId.GetHashCode(), r.ModelColor),
                        .ModelName = r.ModelName
                        }
                modelDic.Add(r.ModelId, modelResult)
            End If

            modelResult.TimesUsed += 1
            modelResult.TotalValue += r.FactoredValue
        Next

        summary.UsedAbsences = absences.Count
        summary.UsedWorktimes = worktimes.Count

        Return modelDic.Values.ToList()
    End Function

    ''' <summary>
    ''' With no batch, the valid counts keep their default values. The loop adds onto the summary's
    ''' totals, so it expects a fresh summary such as the one GetSummary creates. The type id comes
    ''' from _selectedBatch, not from the batch argument.
    ''' </summary>
    Private Sub SetEmploymentSummyValidCounts(batch As Batch, summary As EmploymentSummary)
        If batch Is Nothing Then Return

        ' Passing every category value means employments are not filtered by category.
        Dim kategorienIds = [Enum].GetValues(GetType(MitarbeiterKategorie)).Cast(Of MitarbeiterKategorie)()

        Dim validEmployments = _getCalculationDataCommand.GetEmployments(batch.CompanyId,
                                                                         kategorienIds,
                                                                         batch.IntervalStart,
                                                                         batch.IntervalEnd,
                                                                         {},
                                                                         _selectedBatch.TypeId)

        summary.ValidEmployments = validEmployments.Count

        For ics = 0 To validEmployments.Count - 1
            Dim validEmployment = validEmployments(ics)
            summary.ValidAbsences += validEmployment.AbsencesCount
            summary.ValidWorktimes += validEmployment.WorktimesCount
        Next
    End Sub

    Public ReadOnly Property CanExportData As Boolean
        Get
            ' Export needs at least one settlement and at least one model result.
            Return _settlements IsNot Nothing AndAlso _settlements.Count > 0 AndAlso _allModelResults IsNot Nothing AndAlso _allModelResults.Count > 0
        End Get
    End Property


    Public Property ExportData As IList(Of ExportData)
        Get
            Return _exportData
        End Get
        Set(ByVal value As IList(Of ExportData))
            If Equals(_exportData, value) Then Return
            _exportData = value
            OnPropertyChanged()
            ' Both notifications are raised so bindings to CanExportData are re-read whenever the
            ' export data changes.
            OnPropertyChanged("CanExportData")
        End Set
    End Property

#Region "Commands"


#End Region

End Class
End Namespace
