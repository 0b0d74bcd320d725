' Keeps a filter date range, StartDate to EndDate, in step with a chosen span (week, month, year
' or none) and a relative period (pre-last, last, current, next, selected or none). Changes to
' SelectedFilterSpan, SelectedFilterTime or the selected day all go through SetStartAndEndDate,
' which writes the dates through their properties. Each actual date change raises a property
' notification and then calls OnFilterDateSpanChanged, which derived classes override to react to
' the new range.
Imports Models.Common
Imports HumanResourcesEnums

Public Class TimeRangeBoundViewModelBase
    Inherits ViewModelBase


    Sub New()

        ' The fields are set directly here, so construction raises no notifications and does not
        ' call OnFilterDateSpanChanged. The initial range is the week that begins seven days
        ' before GetFirstDayOfWeek of now, ending six days later.
        _startDate = GetFirstDayOfWeek(DateTime.Now).AddDays(-7)
        _endDate = _startDate.AddDays(6)
        _selectedDay = DateTime.Today
    End Sub

    ''' <summary>
    ''' Display label and enum value pairs offered to the view, exposed read-only through
    ''' FilterSpans.
    ''' </summary>
    Protected _filterSpans As List(Of NameValuePair(Of FilterTimeSpans)) =
         New List(Of NameValuePair(Of FilterTimeSpans)) From {
        New NameValuePair(Of FilterTimeSpans)("Woche", FilterTimeSpans.Week),
        New NameValuePair(Of FilterTimeSpans)("Monat", FilterTimeSpans.Month),
        New NameValuePair(Of FilterTimeSpans)("Jahr", FilterTimeSpans.Year),
        New NameValuePair(Of FilterTimeSpans)("Keine", FilterTimeSpans.None)
    }

    ''' <summary>
    ''' Label and enum value pairs for the relative period, exposed through FilterTimes.
    ''' </summary>
    Protected _filterTimes As List(Of NameValuePair(Of FilterTimeSpanActualities)) =
            New List(Of NameValuePair(Of FilterTimeSpanActualities)) From {
        New NameValuePair(Of FilterTimeSpanActualities)("Vorletzte", FilterTimeSpanActualities.PreLast),
        New NameValuePair(Of FilterTimeSpanActualities)("Letze", FilterTimeSpanActualities.Last),
        New NameValuePair(Of FilterTimeSpanActualities)("Aktuelle", FilterTimeSpanActualities.Actual),
        New NameValuePair(Of FilterTimeSpanActualities)("Nächste", FilterTimeSpanActualities.Next),
        New NameValuePair(Of FilterTimeSpanActualities)("Selektierte", FilterTimeSpanActualities.Selected),
        New NameValuePair(Of FilterTimeSpanActualities)("Keine", FilterTimeSpanActualities.None)
    }


    Public ReadOnly Property FilterSpans() As IEnumerable(Of NameValuePair(Of FilterTimeSpans))
        Get
            Return _filterSpans
        End Get
    End Property

    Public ReadOnly Property FilterTimes() As IEnumerable(Of NameValuePair(Of FilterTimeSpanActualities))
        Get
            Return _filterTimes
        End Get
    End Property


    ''' <summary>
    ''' Empty hook that the StartDate and EndDate setters call after every change.
    ''' </summary>
    Protected Overridable Sub OnFilterDateSpanChanged()

    End Sub

    Protected _startDate As DateTime
    Public Property StartDate As DateTime
        Get
            Return _startDate
        End Get
        Set
            ' The setter only stores and notifies when the value differs, and it keeps only the
            ' date part.
            If value <> _startDate Then
                _startDate = value.Date
                OnPropertyChanged("StartDate")
                OnFilterDateSpanChanged()
            End If
        End Set
    End Property

    Protected _endDate As DateTime

    Public Property EndDate As DateTime
        Get
            Return _endDate
        End Get
        Set
            If value <> _endDate Then
                _endDate = value.Date
                OnPropertyChanged("EndDate")
                OnFilterDateSpanChanged()
            End If
        End Set
    End Property

    Private _selectedDay As DateTime

    ''' <summary>
    ''' Only the Selected period uses this day, but the range is recomputed on every call
    ''' regardless.
    ''' </summary>
    Protected Sub SetSelectedDay(day As Date)

        _selectedDay = day.Date

        SetStartAndEndDate()
    End Sub


    Private _selectedFilterSpan As FilterTimeSpans =
            FilterTimeSpans.Week

    Public Property SelectedFilterSpan As FilterTimeSpans
        Get
            Return _selectedFilterSpan
        End Get
        Set
            ' Setting the same value again returns early, so the range is not recomputed.
            If value = _selectedFilterSpan Then
                Return
            End If

            _selectedFilterSpan = value
            OnPropertyChanged("SelectedFilterSpan")
            SetStartAndEndDate()
        End Set
    End Property

    Private _selectedFilterTime As FilterTimeSpanActualities

    Public Property SelectedFilterTime As FilterTimeSpanActualities
        Get
            Return _selectedFilterTime
        End Get
        Set
            If value = _selectedFilterTime Then
                Return
            End If

            _selectedFilterTime = value
            OnPropertyChanged("SelectedFilterTime")
            SetStartAndEndDate()
        End Set
    End Property

    ''' <summary>
    ''' StartDate is assigned before EndDate, and each end date is derived from the new _startDate.
    ''' A range change can therefore call OnFilterDateSpanChanged twice, and the first call sees the
    ''' new start with the old end. With the None period, no inner case matches, so the start stays
    ''' as it is and only the end is recomputed from it. With the None span, nothing changes.
    ''' </summary>
    Protected Overridable Sub SetStartAndEndDate()
        Select Case _selectedFilterSpan
            Case FilterTimeSpans.Week
                Select Case _selectedFilterTime
                    Case FilterTimeSpanActualities.PreLast
                        StartDate = GetFirstDayOfWeek(DateTime.Now).AddDays(-14)
                    Case FilterTimeSpanActualities.Last
                        StartDate = GetFirstDayOfWeek(DateTime.Now).AddDays(-7)
                    Case FilterTimeSpanActualities.Actual
                        StartDate = GetFirstDayOfWeek(DateTime.Now)
                    Case FilterTimeSpanActualities.Next
                        StartDate = GetFirstDayOfWeek(DateTime.Now).AddDays(7)
                    Case FilterTimeSpanActualities.Selected
                        StartDate = GetFirstDayOfWeek(_selectedDay)
                End Select

                ' A week covers seven days: the start plus six.
                EndDate = _startDate.AddDays(6)
            Case FilterTimeSpans.Month

                Select Case _selectedFilterTime
                    Case FilterTimeSpanActualities.PreLast
                        ' Anchoring on day 1 before AddMonths means that if the current month is
                        ' January, PreLast yields November 1 of the previous year.
                        StartDate = New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).AddMonths(-2)
                    Case FilterTimeSpanActualities.Last
                        StartDate = New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).AddMonths(-1)
                    Case FilterTimeSpanActualities.Actual
                        StartDate = New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1)
                    Case FilterTimeSpanActualities.Next
                        StartDate = New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).AddMonths(1)
                    Case FilterTimeSpanActualities.Selected
                        StartDate = New DateTime(_selectedDay.Year, _selectedDay.Month, 1)
                End Select

                ' DaysInMonth gives the last day, so a February start in a leap year ends on day
                ' 29.
                EndDate =
                    New DateTime(_startDate.Year, _startDate.Month,
                                 DateTime.DaysInMonth(_startDate.Year, _startDate.Month))
            Case FilterTimeSpans.Year

                Select Case _selectedFilterTime
                    Case FilterTimeSpanActualities.PreLast
                        ' With current year Y, PreLast is January 1 of Y-2, and the end below is
                        ' December 31 of that same year.
                        StartDate = New DateTime(DateTime.Now.Year - 2, 1, 1)
                    Case FilterTimeSpanActualities.Last
                        StartDate = New DateTime(DateTime.Now.Year - 1, 1, 1)
                    Case FilterTimeSpanActualities.Actual
                        StartDate = New DateTime(DateTime.Now.Year, 1, 1)
                    Case FilterTimeSpanActualities.Next
                        StartDate = New DateTime(DateTime.Now.Year + 1, 1, 1)
                    Case FilterTimeSpanActualities.Selected
                        StartDate = New DateTime(_selectedDay.Year, 1, 1)
                End Select

                EndDate = New DateTime(_startDate.Year, 12, 31)
        End Select
    End Sub

End Class
