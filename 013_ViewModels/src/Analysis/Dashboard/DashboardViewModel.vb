' Drives a yearly productivity dashboard. It loads day summaries, businesses and thresholds for
' the selected year on a background task, then builds three levels from them: one yearly summary
' per business, weekly or monthly groups for the selected business, and per-day rows for the
' selected group. Selection drives the cascade. Replacing a list resets its selection to the first
' item unless a binding has already changed it, and each selection setter rebuilds the level
' below, ending in a worktime and hourly load for the selected day. Both background loads count
' themselves in BusyOperations and drop their result if the selection they started for has changed
' meanwhile.
Imports System.Threading.Tasks
Imports HumanResourcesEnums
Imports Models.Analysis.Dashboard.Productivity
Imports Models.Assignment
Imports Models.Analysis
Imports Models.Analysis.Dashboard
Imports Models.Extensions
Imports Models.Occurrences
Imports Models.Worktimes
Imports ViewModels.Analysis.Dashboard.Productivity
Imports ViewModels.EventManagement
Imports ViewModels.Extensions
Imports ViewModels.Services

Namespace Analysis.Dashboard

    ''' <summary>
    ''' Holds no data after construction; the constructor only stores its two dependencies, and data
    ''' arrives through LoadDataAsync or a change of SelectedYear.
    ''' </summary>
    Public Class DashboardViewModel
        Inherits ViewModelBase

#Region "Fields"

        ''' <summary>
        ''' Chooses how FillSummaries groups days and how group and day names are formatted; Weekly
        ''' is the default value of _selectedMode.
        ''' </summary>
        Public Enum Modes
            Weekly
            Monthly
        End Enum

        Private _selectedMode As Modes
        Private ReadOnly _repository as IDashboardUnitOfWork
        Private ReadOnly _services as IServicesFactory

        ''' <summary>
        ''' Year whose data is loaded; it defaults to the current year at construction time.
        ''' </summary>
        Private _selectedYear as Integer = DateTime.Now.Year

        ''' <summary>
        ''' Empty arrays rather than Nothing, so Count checks and loops work before the first load;
        ''' LoadDataAsync replaces this field, _businesses and _thresholds together.
        ''' </summary>
        Private _daySummaries As IList(Of BusinessDaySummary) = New BusinessDaySummary(-1) {}
        Private _businesses as IList(Of Business) = new Business(-1) {}

        ''' <summary>
        ''' GetData sorts this list by ValidFrom, and the LastOrDefault lookups rely on that order
        ''' to pick the threshold most recently in effect.
        ''' </summary>
        Private _thresholds as IList(Of Threshold) = new Threshold(-1) {}
#End Region

#Region "Properties"

        Public Property SelectedMode() As Modes
            Get
                Return _selectedMode
            End Get
            Set(value As Modes)
                ' Switching mode regroups the loaded days; the new Weeks list then moves the week
                ' selection, and with it the interval rows.
                If _selectedMode <> value Then
                    _selectedMode = value
                    OnPropertyChanged(NameOf(SelectedMode))
                    SetSummaries()
                End If
            End Set
        End Property

#End Region

        Public Sub New(repository as IDashboardUnitOfWork,
                       services as IServicesFactory)

            If repository Is Nothing Then
                Throw new ArgumentNullException(NameOf(repository))
            End if
            If services Is Nothing Then
                Throw new ArgumentNullException(NameOf(services))
            End If
            
            _repository = repository
            _services = services
        End Sub

        Public Property SelectedYear As Integer
            Get
                Return _selectedYear
            End Get
            Set(value As Integer)
                ' Starts a full reload without awaiting it; LoadDataAsync drops its result if the
                ' year changes again before the load finishes.
                If _selectedYear <> value Then
                    _selectedYear = value
                    OnPropertyChanged(NameOf(SelectedYear))
                    TryLoadDataAsync()
                End If
            End Set
        End Property

#Region "Productivity"

#Region "Weeks"

        Private _weeks As IList(Of WeeklySummary)
        Public Property Weeks As IList(Of WeeklySummary)
            Get
                Return _weeks
            End Get
            Private Set(value As IList(Of WeeklySummary))
                If Not Object.Equals(_weeks, value) Then
                    ' The selection is captured before PropertyChanged because a bound list
                    ' control may set SelectedWeek in response; the selection is reset to the
                    ' first week, or Nothing for a null list, only if nothing changed it.
                    Dim old = _selectedWeek
                    _weeks = value
                    OnPropertyChanged(NameOf(Weeks))
                    If Object.Equals(_selectedWeek, old) Then
                        SelectedWeek = If(value Is Nothing, Nothing, value.FirstOrDefault())
                    End If
                End If
            End Set
        End Property

        Private _selectedWeek as WeeklySummary
        Public Property SelectedWeek As WeeklySummary
            Get
                Return _selectedWeek
            End Get
            Set(value As WeeklySummary)
                If Not Object.Equals(_selectedWeek, value) Then
                    _selectedWeek = value
                    OnPropertyChanged(NameOf(SelectedWeek))
                    ' Rebuilds the day rows and interval rows for the new week, which in turn
                    ' resets the selected day.
                    SetIntervalSummaries()
                End If
            End Set
        End Property

#Region "SetSummaries"

        Private Sub SetSummaries()
            ' With no selected business or no loaded days there is nothing to group, so Weeks is
            ' emptied, which also clears the week selection and the rows that depend on it.
            If _selectedBusinessSummary Is Nothing OrElse _daySummaries Is Nothing OrElse _daySummaries.Count = 0 Then
                    ClearSummaries()
                    Return
            End If

            FillSummaries()
        End Sub

#Region "Clear"

        Private Sub ClearSummaries()
            Weeks = new WeeklySummary(-1) {}
        End Sub

#End Region

#Region "Fill"

        Private Sub FillSummaries()
            Dim businessId = _selectedBusinessSummary.BusinessId
            ' One pass groups the selected business's days by interval key: the dictionary finds
            ' an existing group, and the list keeps groups in order of first appearance. Example:
            ' in Monthly mode, a day in March has key 3, so all March days add into one group
            ' spanning the first to the last day of March.
            Dim days = _daySummaries.Where(Function(x) x.BusinessId = businessId).ToList()
            Dim result = new List(Of WeeklySummary)
            Dim groups = New Dictionary(Of Integer, WeeklySummary)
            Dim group As WeeklySummary = Nothing
            For i = 0 To days.Count - 1
                Dim day = days(i)
                Dim intervalValue = GetIntervalValue(day, _selectedMode)
                If Not groups.TryGetValue(intervalValue, group) Then
                    Dim interval = GetIntervalTimespan(_selectedMode, day)
                    group = new WeeklySummary With {
                        .IntervalEnd = interval(1),
                        .IntervalStart = interval(0),
                        .Interval = intervalValue,
                        .DisplayName = GetIntervalName(day)
                    }
                    result.Add(group)
                    groups.Add(intervalValue, group)
                End If

                ' Group totals are plain sums of the day values; RequiredHours is summed here,
                ' PlannedHours is not.
                group.PlannedSales += day.PlannedSales
                group.RequiredHours += day.RequiredHours
                group.Sales += day.Sales
                group.WorkedHours += day.WorkedHours
            Next
            ' Colors are set before Weeks is replaced, so bindings see them together with the new
            ' list.
            SetThresholdColors(businessId, result, _selectedMode)
            Weeks = result
        End Sub

#Region "GetIntervalName"

        Private Function GetIntervalName(day As BusinessDaySummary) As String
            Select Case _selectedMode
                Case Modes.Weekly
                    ' The name comes from the localization service formatting the week number; if
                    ' the factory returns no service, the name is Nothing.
                    Return _services.GetLocalizationService()?.GetCalendarWeek(GetCalendarWeek(day.Day))
                Case Modes.Monthly
                    ' Full month name in the current culture.
                    Return day.Day.ToString("MMMM")
            End Select
            Return String.Empty
        End Function

#End Region

#Region "GetIntervalTimespan"

        ''' <summary>
        ''' Returns the start at index 0 and the end at index 1, which is how FillSummaries reads
        ''' it; a mode without a case gets a one-day interval.
        ''' </summary>
        Private Shared Function GetIntervalTimespan(mode As Modes, day As BusinessDaySummary) As DateTime()
            Select Case mode
                Case Modes.Weekly
                    Return New DateTime() {GetFirstDayOfWeek(day.Day), GetLastDayOfWeek(day.Day)}
                Case Modes.Monthly
                    Return New DateTime() {GetFirstDayOfMonth(day.Day), GetLastDayOfMonth(day.Day)}
            End Select
            Return New DateTime() {day.Day, day.Day}
        End Function

#End Region

#Region "GetIntervalValue"
        ''' <summary>
        ''' Key that identifies a group within the loaded year: the calendar week number, or the
        ''' month number 1 to 12; a mode without a case returns 0, which would put all days into one
        ''' group.
        ''' </summary>
        Private Shared Function GetIntervalValue(day As BusinessDaySummary, mode As Modes) As Integer
            Select Case mode
                Case Modes.Weekly
                    Return GetCalendarWeek(day.Day)
                Case Modes.Monthly
                    Return day.Day.Month
            End Select
            Return 0
        End Function

#End Region

        Private Sub SetThresholdColors(businessId As Guid, intervals As IEnumerable(Of WeeklySummary), mode As Modes)
            ' Because the thresholds are sorted by ValidFrom, LastOrDefault picks the latest
            ' threshold that took effect on or before the interval start. Example: with thresholds
            ' valid from January and July, an interval starting in August uses the July one and
            ' one starting in March uses the January one. An interval before any ValidFrom gets no
            ' threshold, and its color property is left unchanged.
            Dim salesPerHThresholds = GetBusinessSalesPerHourThresholds(businessId)
            Dim salesThresholds = GetBusinessSalesThresholds(businessId)
            For Each item In intervals
                Dim thresholdSPH = salesPerHThresholds.LastOrDefault(Function(x) x.ValidFrom <= item.IntervalStart)
                Dim thresholdSales = salesThresholds.LastOrDefault(Function(x) x.ValidFrom <= item.IntervalStart)
                If thresholdSPH IsNot Nothing Then
                    item.SalesPerHoursThresholdColor = thresholdSPH.GetThresholdColor(item.SalesPerHour, -1)
                End If
                If thresholdSales IsNot Nothing Then
                    ' Sales per day: the interval's sales over its calendar days, e.g. a week's over 7.
                    Dim dayCount = (item.IntervalEnd.Date - item.IntervalStart.Date).Days + 1
                    item.SalesThresholdColor = thresholdSales.GetThresholdColor(item.Sales / dayCount, -1)
                End If
            Next
        End Sub

#End Region

#End Region

#End Region

#Region "BusinessSummaries"

        Private _businessSummaries As IList(Of BusinessSummary) = New BusinessSummary(-1) {}
        Private _selectedBusinessSummary as BusinessSummary

        Public Property BusinessSummaries As IList(Of BusinessSummary)
            Get
                Return _businessSummaries
            End Get
            Set(value As IList(Of BusinessSummary))
                ' Uses the same selection-preserving pattern as Weeks: the selection moves to the
                ' first summary only if no binding changed it during the PropertyChanged
                ' notification.
                If Not Object.Equals(_businessSummaries, value) Then
                    Dim old = _selectedBusinessSummary
                    _businessSummaries = value
                    OnPropertyChanged(NameOf(BusinessSummaries))
                    If Object.Equals(_selectedBusinessSummary, old) Then
                        SelectedBusinessSummary = if(value is nothing, nothing, value.FirstOrDefault())
                    End if
                End If
            End Set
        End Property

        Public Property SelectedBusinessSummary() As BusinessSummary
            Get
                Return _selectedBusinessSummary
            End Get
            Set(value As BusinessSummary)
                If Not Object.Equals(_selectedBusinessSummary, value) Then
                    _selectedBusinessSummary = value
                    OnPropertyChanged(NameOf(SelectedBusinessSummary))
                    ' SetSummaries may already rebuild the interval rows through a change of week
                    ' selection; the direct call covers the case where the week selection stays
                    ' the same, for example when Weeks stays empty.
                    SetSummaries
                    SetIntervalSummaries()
                End If
            End Set
        End Property

#Region "SetSummaries"

        ''' <summary>
        ''' Builds one summary per loaded business for the whole selected year and publishes it,
        ''' which resets the business selection and, through it, every lower level.
        ''' </summary>
        Private Sub SetBusinessSummaries()
            If _businesses Is Nothing OrElse _businesses.Count = 0 Then
                    BusinessSummaries = New BusinessSummary(-1) {}
                    Return
            End If

            Dim intervalStart = New DateTime(_selectedYear, 1, 1)
            Dim intervalEnd = New DateTime(_selectedYear, 12, 31)

            Dim result = GetBusinessSummaryObjects(intervalStart, intervalEnd)
            BusinessSummaries = SetBusinessSummaries(result.Item1, result.Item2, intervalStart, intervalEnd)
        End Sub

#Region "GetSummaryObjects"

        ''' <summary>
        ''' The list keeps the business order from GetData (SortId, then Name), and the dictionary
        ''' gives lookup by BusinessUID during accumulation. Both hold the same objects, so adding
        ''' into a dictionary entry updates the listed summary. A duplicate BusinessUID makes
        ''' Dictionary.Add throw.
        ''' </summary>
        Private Function GetBusinessSummaryObjects(intervalStart As DateTime,
                                                   intervalEnd As DateTime) As Tuple(Of List(Of BusinessSummary), Dictionary(Of Guid, BusinessSummary))
            Dim result = new List(Of BusinessSummary)
            Dim groups = new Dictionary(Of Guid, BusinessSummary)
            For Each business In _businesses
                Dim summary = New BusinessSummary With {
                    .BusinessId = business.BusinessUID,
                    .BusinessName = business.Name,
                    .IntervalEnd = intervalEnd,
                    .IntervalStart = intervalStart
                }
                result.Add(summary)
                groups.Add(business.BusinessUID, summary)
            Next
            Return New Tuple(Of List(Of BusinessSummary), Dictionary(Of Guid, BusinessSummary))(result, groups)
        End Function

#End Region

#Region "SetSummaries"
        Private Function SetBusinessSummaries(summaries As IList(Of BusinessSummary), summariesGrouped As Dictionary(Of Guid, BusinessSummary), 
                                              intervalStart As DateTime, intervalEnd As DateTime) As IList(Of BusinessSummary)
            ' Every day summary inside the year must belong to a business in _businesses, because
            ' the dictionary indexer throws KeyNotFoundException for an unknown id.
            For Each business In _daySummaries
                If business.Day < intervalStart OrElse business.Day > intervalEnd Then
                    Continue For
                End If

                Dim groupSummary = summariesGrouped(business.BusinessId)
                groupSummary.PlannedHours += business.PlannedHours
                groupSummary.PlannedSales += business.PlannedSales
                groupSummary.Sales += business.Sales
                groupSummary.WorkedHours += business.WorkedHours
            Next

            For Each summary In summaries
                ' Example: sales of 10000 over 300 worked hours give 33.33; zero worked hours give
                ' 0 instead of dividing by zero.
                summary.SalesPerHour = If(summary.WorkedHours = 0, 0, Math.Round(summary.Sales/summary.WorkedHours, 2))
            Next

            Return summaries
        End Function

#End Region


#End Region

#Region "DayDetails"

        Private _dayDetails As IList(Of BusinessDayDetails)
        Private _selectedDayDetails As BusinessDayDetails

        Public Property DayDetails As IList(Of BusinessDayDetails)
            Get
                Return _dayDetails
            End Get
            Set(value As IList(Of BusinessDayDetails))
                ' Same pattern as Weeks; when the first day becomes selected, its worktime load
                ' starts.
                If Not Object.Equals(_dayDetails, value) Then
                    Dim old = _selectedDayDetails
                    _dayDetails = value
                    OnPropertyChanged(NameOf(DayDetails))
                    If Object.Equals(_selectedDayDetails, old) Then
                        SelectedDayDetails = If(value is Nothing, Nothing, value.FirstOrDefault())
                    End If
                End If
            End Set
        End Property

        Public Property SelectedDayDetails As BusinessDayDetails
            Get
                Return _selectedDayDetails
            End Get
            Set(value As BusinessDayDetails)
                If Not Object.Equals(_selectedDayDetails, value) Then
                    _selectedDayDetails = value
                    OnPropertyChanged(NameOf(SelectedDayDetails))
                    ' Fire-and-forget load of the selected day's worktimes; a Nothing selection
                    ' clears both worktime lists at once.
                    TryLoadWorktimesAsync()
                End If
            End Set
        End Property

#End Region

#End Region

#Region "IntervalSummaries"

        Private _intervalSummaries As IList(Of BusinessIntervalSummary) = New BusinessIntervalSummary(-1) {}

        Public Property IntervalSummaries As IList(Of BusinessIntervalSummary)
            Get
                Return _intervalSummaries
            End Get
            Set(value As IList(Of BusinessIntervalSummary))
                If Not Object.Equals(_intervalSummaries, value) Then
                    _intervalSummaries = value
                    OnPropertyChanged(NameOf(IntervalSummaries))
                End If
            End Set
        End Property

#Region "GetSummaries"

        Private Sub SetIntervalSummaries()
            ' Both a business and a week must be selected; otherwise both row lists are emptied,
            ' which also clears the day selection and its worktimes.
            If _selectedBusinessSummary Is Nothing OrElse _selectedWeek Is Nothing Then
                DayDetails = New BusinessDayDetails(-1) {}
                IntervalSummaries = New BusinessIntervalSummary(-1) {}
                Return
            End If
            Dim businessId = _selectedBusinessSummary.BusinessId
            Dim start = _selectedWeek.IntervalStart
            Dim [end] = _selectedWeek.IntervalEnd
            Dim sPHThresholds = GetBusinessSalesPerHourThresholds(businessId)
            Dim dayDetailList = new List(Of BusinessDayDetails)
            ' One row per calendar day from start to end. The rows are prefilled, so days without
            ' data still appear with zero totals.
            Dim intervalSummaryList = GetIntervalSummaries(_selectedMode, start, [end])
            For Each day As BusinessDaySummary In _daySummaries
                If day.Day < start OrElse day.Day > [end] OrElse day.BusinessId <> businessId Then
                    Continue For
                End If

                Dim details = GetDayDetail(businessId, sPHThresholds, day)

                dayDetailList.Add(details)

                ' The row index is the day's offset from the interval start, which matches the
                ' one-row-per-day layout of GetIntervalSummaries. Example: in a week starting on a
                ' Monday, Wednesday's values go to row 2. The filter above keeps the offset inside
                ' the list.
                With intervalSummaryList((day.Day.Date - start).Days)
                    .PlannedHours += day.PlannedHours
                    .PlannedSales += day.PlannedSales
                    .RequiredHours += day.RequiredHours
                    .Sales += day.Sales
                    .WorkedHours += day.WorkedHours
                End With
            Next

            DayDetails = dayDetailList
            IntervalSummaries = intervalSummaryList
        End Sub

#End Region

#Region "GetSummaries"

        ''' <summary>
        ''' The loop includes intervalEnd, so a seven-day week yields seven rows and a 31-day month
        ''' yields 31.
        ''' </summary>
        Private Shared Function GetIntervalSummaries(mode As Modes, intervalStart As DateTime, 
                                                     intervalEnd As DateTime) As List(Of BusinessIntervalSummary)
            Dim result = new List(Of BusinessIntervalSummary)
            Dim interval = intervalStart
            Do While interval <= intervalEnd
                result.Add(New BusinessIntervalSummary With {
               .DayName = GetDayName(mode, interval)
               })
                interval = interval.AddDays(1)
            Loop

            Return result
        End Function

#Region "GetDayName"

        ''' <summary>
        ''' Weekly rows show only the abbreviated weekday; monthly rows add day and month, because
        ''' weekday names repeat within a month.
        ''' </summary>
        Private Shared Function GetDayName(mode As Modes, day As Date) As string
            Select Case mode
                Case Modes.Weekly
                    Return day.ToString("ddd")
                Case Modes.Monthly
                    Return day.ToString("ddd dd.MM")
            End Select
            return String.Empty
        End Function

#End Region

#End Region

#Region "GetDayDetail"

        Private Shared Function GetDayDetail(businessId As Guid, sPHThresholds As IList(Of Threshold),
            day As BusinessDaySummary) As BusinessDayDetails
            ' Takes the latest threshold valid on that day. Example: 1234.5 sales over 8 worked
            ' hours give 154.31, which is then colored. When no threshold applies, the color is
            ' -1, the same value passed to GetThresholdColor as its second argument.
            Dim threshold = sPHThresholds.LastOrDefault(Function(x) x.ValidFrom <= day.Day)
            Dim salesPerHour = If(day.WorkedHours = 0, 0, Math.Round(day.Sales / day.WorkedHours, 2))

            Return New BusinessDayDetails With {
                .BusinessId = businessId,
                .Day = day.Day,
                .HoursDifference = day.WorkedHours - day.PlannedHours,
                .PlannedHours = day.PlannedHours,
                .PlannedSales = day.PlannedSales,
                .Sales = day.Sales,
                .SalesDifference = day.Sales - day.PlannedSales,
                .SalesPerHour = salesPerHour,
                .SalesPerHourThresholdColor = If(threshold?.GetThresholdColor(salesPerHour, -1), -1),
                .WorkedHours = day.WorkedHours
            }
        End Function

#End Region

#Region "GetDayDetails"

        ''' <summary>
        ''' Thresholds of type UmsatzProZeit for one business, still in ValidFrom order; the list is
        ''' empty if none are loaded.
        ''' </summary>
        Private Function GetBusinessSalesPerHourThresholds(businessId As Guid) As IList(Of Threshold)
            If _thresholds Is Nothing Then
                Return New Threshold(-1) {}
            End If
            Return _thresholds.Where(Function(x) x.BusinessId = businessId AndAlso
                                     x.Type = SchwellenTypen.UmsatzProZeit).ToList()
        End Function

        ''' <summary>
        ''' Thresholds of type UmsatzProTag for one business; SetThresholdColors compares them with
        ''' the average sales per day of an interval.
        ''' </summary>
        Private Function GetBusinessSalesThresholds(businessId As Guid) As IList(Of Threshold)
            If _thresholds Is Nothing Then
                Return New Threshold(-1) {}
            End If
            Return _thresholds.Where(Function(x) x.BusinessId = businessId AndAlso
                                     x.Type = SchwellenTypen.UmsatzProTag).ToList()
        End Function

#End Region

#End Region

#End Region

#Region "Worktimes"

        Private _worktimes As IList(Of Worktime) = New Worktime(-1) {}
        Public Property Worktimes As IList(Of Worktime)
            Get
                Return _worktimes
            End Get
            Private Set(value As IList(Of Worktime))
                If Not Object.Equals(_worktimes, value) Then
                    ' The list is never Nothing, because a Nothing value is replaced by an empty
                    ' array.
                    _worktimes = If(value, new Worktime(-1) {})
                    OnPropertyChanged(NameOf(Worktimes))
                End If
            End Set
        End Property

        Private _hourlyDistribution As IList(Of Demands.DemandHourlySummary) = New Demands.DemandHourlySummary(-1) {}

        Public Property HourlyDistribution As IList(Of Demands.DemandHourlySummary)
            Get
                Return _hourlyDistribution
            End Get
            Private Set(value As IList(Of Demands.DemandHourlySummary))
                If Not Object.Equals(_hourlyDistribution, value) Then
                    _hourlyDistribution = value
                    OnPropertyChanged(NameOf(HourlyDistribution))
                End If
            End Set
        End Property

#Region "Get"

        ''' <summary>
        ''' Runs on a background thread from TryLoadWorktimesAsync. It loads one business's
        ''' worktimes for a single day, for the departments from the filter, or for an empty
        ''' department list when there is no filter. The worktimes are sorted by department sort id
        ''' and then by start time, and the hourly counts are derived from the same list.
        ''' </summary>
        Private Function GetWorktimes(day As Date, businessId As Guid) As Tuple(Of IList(Of Worktime), IList(Of Demands.DemandHourlySummary))
            Dim filter = _services.GetFilterResolver()
            Dim departments = filter?.GetDepartments()
            If departments Is Nothing Then
                departments = new Guid(-1) {}
            End If

            Dim result = _repository.Worktimes.GetWorktimes(new Guid() {businessId}, departments, day, day, False).
                OrderBy(Function(time) time.DepartmentSortId).
                ThenBy(Function(time) time.WorkStart).
                ToList()
            Return New Tuple(Of IList(Of Worktime), IList(Of Demands.DemandHourlySummary))(result, GetHourlyDistribution(result))
        End Function

        ''' <summary>
        ''' Counts how many worktimes touch each hour. The first bucket is the start time truncated
        ''' to the hour, and the loop runs while a bucket start is at or before WorkEnd, so the end
        ''' hour counts even when a worktime ends exactly on the hour. Example: 08:30 to 11:00 adds
        ''' one to 08, 09, 10 and 11; 08:30 to 10:45 adds one to 08, 09 and 10. Worktimes without
        ''' WorkEnd are skipped, and buckets appear in the order first seen, not sorted by time.
        ''' </summary>
        Private Shared Function GetHourlyDistribution(times As IList(Of Worktime)) As IList(Of Demands.DemandHourlySummary)
            Dim result = new List(Of Demands.DemandHourlySummary)
            Dim groups = new Dictionary(Of DateTime, Demands.DemandHourlySummary)
            Dim group As Demands.DemandHourlySummary = Nothing

            For Each item In times
                If Not item.WorkEnd.HasValue Then
                    Continue For
                End If
                Dim interval = item.WorkStart.Date.Add(New TimeSpan(item.WorkStart.Hour, 0, 0))
                Do While interval <= item.WorkEnd.Value
                    If Not groups.TryGetValue(interval, group) Then
                        group = new Demands.DemandHourlySummary() With {
                            .Time = interval
                        }
                        result.Add(group)
                        groups.Add(interval, group)
                    End If

                    group.Worked += 1
                    interval = interval.AddHours(1)
                Loop
            Next

            Return result
        End Function

#End Region

#Region "LoadWorktimes"

        ''' <summary>
        ''' Async Sub, so the setter can start it without awaiting; errors go to the exception
        ''' handler from the services factory.
        ''' </summary>
        private Async Sub TryLoadWorktimesAsync()
            If _selectedDayDetails Is Nothing Then
                Worktimes = New Worktime(-1) {}
                HourlyDistribution = New Demands.DemandHourlySummary(-1) {}
                Return
            End If
            Try
                ' The counter goes up before the await and down in Finally, so it stays balanced
                ' on the early return and on errors.
                BusyOperations += 1
                Dim day = _selectedDayDetails
                Dim result = Await Task.Run(Function() GetWorktimes(day.Day, day.BusinessId))
                ' The selection may have changed while the load ran; a stale result is dropped so
                ' it cannot overwrite the newer day's worktimes.
                If Not Object.Equals(_selectedDayDetails, day) Then
                    Return
                End If
                Worktimes = result.Item1
                HourlyDistribution = result.Item2
            Catch e As Exception
                Dim handler = _services.GetExceptionHandler()
                handler?.HandleException(_services.GetLocalizationService()?.ErrorLoadingWorktimes, e, NameOf(TryLoadWorktimesAsync))
            Finally
                BusyOperations -= 1
            End Try

        End Sub

#End Region

#End Region

#Region "LoadData"

#Region "Get"

        ''' <summary>
        ''' Runs on a background thread and reads _selectedYear at that moment. Missing filter
        ''' selections become empty id arrays before the repositories are queried.
        ''' </summary>
        Private Function GetData() As Tuple(Of IList(Of BusinessDaySummary), IList(Of Business), IList(Of Threshold))
            Dim filter = _services.GetFilterResolver()
            Dim businesses = filter?.GetBusinesses()
            If businesses Is Nothing Then
                businesses = new Guid(-1) {}
            End If
            Dim departments = filter?.GetDepartments()
            If departments Is Nothing Then
                departments = new Guid(-1) {}
            End If

            Dim beginOfYear = New DateTime(_selectedYear, 1, 1)
            Dim endOfYear = New DateTime(_selectedYear, 12, 31)

            Dim summaries = _repository.BusinessDays.GetDaySummaries(businesses, departments, beginOfYear, endOfYear, True)
            Dim sortedBusinesses = _repository.Businesses.GetBusinesses(businesses, False, False).
                OrderBy(Function(x) x.SortId).
                ThenBy(Function(x) x.Name).
                ToList()

            Dim thresholds = _repository.Thresholds.GetThresholds(businesses)

            ' Sorting by ValidFrom here is what lets every later LastOrDefault lookup treat the
            ' last match as the threshold currently in effect.
            Dim sortedThresholds = thresholds.OrderBy(Function(x) x.ValidFrom).ToList()

            Return New Tuple(Of IList(Of BusinessDaySummary), IList(Of Business),
                    IList(Of Threshold))(summaries, 
                    sortedBusinesses, 
                    sortedThresholds)
        End Function

#End Region

        ''' <summary>
        ''' Fire-and-forget wrapper for the SelectedYear setter; LoadDataAsync catches its own
        ''' exceptions, so nothing escapes the Async Sub.
        ''' </summary>
        Private Async Sub TryLoadDataAsync()
                Await LoadDataAsync()
        End Sub

        ''' <summary>
        ''' Awaitable entry point for the first load; the result is applied on the calling context
        ''' after the background fetch.
        ''' </summary>
        Public Async Function LoadDataAsync() as Task
            Try
                BusyOperations += 1
                Dim year = _selectedYear
                Dim result = Await Task.Run(Function() GetData())
                ' A newer year was chosen during the fetch, so this result is dropped and the load
                ' started for that year applies its own.
                If year <> _selectedYear Then
                    Return
                End If
                ' The fields are replaced before SetBusinessSummaries because every aggregation
                ' step below it reads them.
                _businesses = result.Item2
                _daySummaries = result.Item1
                _thresholds = result.Item3
                SetBusinessSummaries
            Catch e As Exception
                Dim handler = _services.GetExceptionHandler()
                handler?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData, e, NameOf(LoadDataAsync))
            Finally
                BusyOperations -= 1
            End Try
        End function

#End Region

#Region "Dashboard"

#End Region

    End Class

End Namespace
