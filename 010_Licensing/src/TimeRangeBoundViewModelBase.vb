' Keeps a start and end date for a filter chosen as a span (week, month or year) and a position
' relative to now (previous-to-last, last, current or next). Changing either selection raises its
' own PropertyChanged and then recomputes both dates through SetStartAndEndDate, which sets
' StartDate first and derives EndDate from it. The name-value lists supply display labels for
' binding the two selections to list controls. The initial dates match the default Week and Last
' selection.
Imports Fenmerel.TimeAndDate

Public Class TimeRangeBoundViewModelBase
    Inherits ViewModelBase

#Region "Definitions"

    Public Enum FilterTimeSpans
        Week
        Month
        Year
    End Enum

    Public Enum FilterTimeSpanActualities
        PreviousToLast
        Last
        Current
        [Next]
    End Enum

#End Region

#Region "Data"

    Protected _filterSpans As New List(Of NameValuePair(Of FilterTimeSpans)) From {
        New NameValuePair(Of FilterTimeSpans)("Woche", FilterTimeSpans.Week),
        New NameValuePair(Of FilterTimeSpans)("Monat", FilterTimeSpans.Month),
        New NameValuePair(Of FilterTimeSpans)("Jahr", FilterTimeSpans.Year)
        }

    Protected _filterTimes As New List(Of NameValuePair(Of FilterTimeSpanActualities)) From {
        New NameValuePair(Of FilterTimeSpanActualities)("Vorletzte", FilterTimeSpanActualities.PreviousToLast),
        New NameValuePair(Of FilterTimeSpanActualities)("Letze", FilterTimeSpanActualities.Last),
        New NameValuePair(Of FilterTimeSpanActualities)("Aktuelle", FilterTimeSpanActualities.Current),
        New NameValuePair(Of FilterTimeSpanActualities)("Nächste", FilterTimeSpanActualities.Next)
        }

    ''' <summary>
    ''' Fields initialize in order, so _startDate is set before _endDate is derived from it; the
    ''' range covers seven days, the start plus six.
    ''' </summary>
    Protected _startDate As Date = GetWeekOfYearStart(Date.Now).AddDays(-7)
    Protected _endDate As Date = _startDate.AddDays(6)

#End Region

#Region "Properties"

    Private _selectedFilterSpan As FilterTimeSpans = FilterTimeSpans.Week

    ''' <summary>
    ''' Defaults to Last, matching the initial dates.
    ''' </summary>
    Private _selectedFilterTime As FilterTimeSpanActualities = FilterTimeSpanActualities.Last

    Public ReadOnly Property FilterSpans As IEnumerable(Of NameValuePair(Of FilterTimeSpans))
        Get
            Return Me._filterSpans
        End Get
    End Property

    Public ReadOnly Property FilterTimes As IEnumerable(Of NameValuePair(Of FilterTimeSpanActualities))
        Get
            Return Me._filterTimes
        End Get
    End Property

    Public Property StartDate As Date
        Get
            Return Me._startDate
        End Get
        Set(value As Date)
            ' The comparison uses the untruncated value but only its date part is stored, so a
            ' value carrying a time of day raises the event even when the stored date stays the
            ' same.
            If value <> Me._startDate Then
                Me._startDate = value.Date
                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property EndDate As Date
        Get
            Return Me._endDate
        End Get
        Set(ByVal value As Date)
            If value <> Me._endDate Then
                Me._endDate = value.Date
                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property SelectedFilterSpan As FilterTimeSpans
        Get
            Return Me._selectedFilterSpan
        End Get
        Set(ByVal value As FilterTimeSpans)
            If value <> Me._selectedFilterSpan Then
                Me._selectedFilterSpan = value
                ' The selection notification fires before the dates move, so listeners briefly see
                ' the new selection with the old range, followed by StartDate and EndDate
                ' notifications if those change.
                OnPropertyChanged()
                Me.SetStartAndEndDate()
            End If
        End Set
    End Property

    Public Property SelectedFilterTime As FilterTimeSpanActualities
        Get
            Return Me._selectedFilterTime
        End Get
        Set(ByVal value As FilterTimeSpanActualities)
            If value <> Me._selectedFilterTime Then
                Me._selectedFilterTime = value
                OnPropertyChanged()
                Me.SetStartAndEndDate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each branch sets StartDate from Date.Now and then derives EndDate from the stored
    ''' _startDate, so the end always follows the already truncated start. The method is
    ''' Overridable, so a derived model can replace these range rules.
    ''' </summary>
    Protected Overridable Sub SetStartAndEndDate()

        Select Case Me._selectedFilterSpan

            Case FilterTimeSpans.Week

                Select Case Me._selectedFilterTime

                    Case FilterTimeSpanActualities.PreviousToLast

                        ' Weeks step by whole multiples of seven days from the week start that
                        ' GetWeekOfYearStart returns; PreviousToLast goes fourteen days back.
                        Me.StartDate = GetWeekOfYearStart(Date.Now).AddDays(-14)

                    Case FilterTimeSpanActualities.Last

                        Me.StartDate = GetWeekOfYearStart(Date.Now).AddDays(-7)

                    Case FilterTimeSpanActualities.Current

                        Me.StartDate = GetWeekOfYearStart(Date.Now)

                    Case FilterTimeSpanActualities.Next

                        Me.StartDate = GetWeekOfYearStart(Date.Now).AddDays(7)

                End Select

                Me.EndDate = Me._startDate.AddDays(6)

            Case FilterTimeSpans.Month

                Select Case Me._selectedFilterTime

                    Case FilterTimeSpanActualities.PreviousToLast

                        ' AddMonths crosses year boundaries: with a current month of 1, minus two
                        ' gives month 11 of the previous year.
                        Me.StartDate = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-2)

                    Case FilterTimeSpanActualities.Last

                        Me.StartDate = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-1)

                    Case FilterTimeSpanActualities.Current

                        Me.StartDate = New Date(Date.Now.Year, Date.Now.Month, 1)

                    Case FilterTimeSpanActualities.Next

                        Me.StartDate = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(1)

                End Select

                ' Gives the last day of the start's month, so a 30-day month ends on the 30th and
                ' a leap-year February on the 29th.
                Me.EndDate = New Date(Me._startDate.Year, Me._startDate.Month, Date.DaysInMonth(Me._startDate.Year, Me._startDate.Month))

            Case FilterTimeSpans.Year

                Select Case Me._selectedFilterTime

                    Case FilterTimeSpanActualities.PreviousToLast

                        Me.StartDate = New Date(Date.Now.Year - 2, 1, 1)

                    Case FilterTimeSpanActualities.Last

                        Me.StartDate = New Date(Date.Now.Year - 1, 1, 1)

                    Case FilterTimeSpanActualities.Current

                        Me.StartDate = New Date(Date.Now.Year, 1, 1)

                    Case FilterTimeSpanActualities.Next

                        Me.StartDate = New Date(Date.Now.Year + 1, 1, 1)

                End Select

                ' In this branch the range always runs from the first of January to the
                ' thirty-first of December of the chosen year.
                Me.EndDate = New Date(Me._startDate.Year, 12, 31)

        End Select

    End Sub

#End Region


End Class
