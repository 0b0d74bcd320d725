' Holds a date interval for a time-range filter and recalculates it whenever the chosen span
' (week, month or year) or the chosen relative period changes. The two list fields feed pickers
' with label/value pairs: span labels come from the localization service given to the constructor,
' and period labels are fixed German strings. Setting SelectedFilterSpan or SelectedFilterTime
' first raises its own property change and then calls SetStartAndEndDate. That method writes
' IntervalStart before IntervalEnd, because the end is derived from the stored start, and finally
' raises SelectedRangeChanged.
Imports HumanResourcesEnums
Imports Models.Common

Public Class TimeRangeFilter
    Inherits Models.NotifierObject

    Protected _filterSpans As List(Of NameValuePair(Of FilterTimeSpans))
    ''' <summary>
    ''' The order here is the order the picker shows. LastYet is given the same start as Previous in
    ''' every span, and only its end differs.
    ''' </summary>
    Protected _filterTimes As List(Of NameValuePair(Of FilterTimeSpanActualities)) =
        New List(Of NameValuePair(Of FilterTimeSpanActualities)) From {
            New NameValuePair(Of FilterTimeSpanActualities)("Vorletzte", FilterTimeSpanActualities.PreviousPrevious),
            New NameValuePair(Of FilterTimeSpanActualities)("Letze", FilterTimeSpanActualities.Previous),
            New NameValuePair(Of FilterTimeSpanActualities)("Aktuelle", FilterTimeSpanActualities.Current),
            New NameValuePair(Of FilterTimeSpanActualities)("Nächste", FilterTimeSpanActualities.Next),
            New NameValuePair(Of FilterTimeSpanActualities)("Selektierte", FilterTimeSpanActualities.Selected),
            New NameValuePair(Of FilterTimeSpanActualities)("Letzter - Gestern", FilterTimeSpanActualities.LastYet)
        }

    Public ReadOnly Property FilterSpans As IEnumerable(Of NameValuePair(Of FilterTimeSpans))
        Get
            Return _filterSpans
        End Get
    End Property

    Public ReadOnly Property FilterTimes As IEnumerable(Of NameValuePair(Of FilterTimeSpanActualities))
        Get
            Return _filterTimes
        End Get
    End Property


    ''' <summary>
    ''' Initialised to the current date when the object is created. The Selected cases read it to
    ''' choose which week, month or year to show.
    ''' </summary>
    Private _selectedDay As Date = Date.Today

    Protected _intervalStart As Date

    Public Property IntervalStart As Date
        Get
            Return _intervalStart
        End Get
        Set
            ' The check compares the raw value with the stored date before the time is dropped. So
            ' a value of today at 14:00 counts as a change against a stored today at 00:00, and a
            ' notification is raised even though the stored date stays the same.
            If Not Value = _intervalStart Then
                _intervalStart = Value.Date
                OnPropertyChanged(NameOf(IntervalStart))
            End If
        End Set
    End Property

    Protected _intervalEnd As Date

    Public Property IntervalEnd As Date
        Get
            Return _intervalEnd
        End Get
        Set
            If Not Value = _intervalEnd Then
                _intervalEnd = Value.Date
                OnPropertyChanged(NameOf(IntervalEnd))
            End If
        End Set
    End Property

    Private _selectedFilterSpan As FilterTimeSpans = FilterTimeSpans.Week

    Public Property SelectedFilterSpan As FilterTimeSpans
        Get
            Return _selectedFilterSpan
        End Get
        Set
            If Not Value = _selectedFilterSpan Then
                _selectedFilterSpan = Value
                OnPropertyChanged(NameOf(SelectedFilterSpan))
                ' Recalculating after the notification means listeners see the new span before the
                ' interval and SelectedRangeChanged follow.
                SetStartAndEndDate()
            End If
        End Set
    End Property

    Private _selectedFilterTime As FilterTimeSpanActualities

    Public Property SelectedFilterTime As FilterTimeSpanActualities
        Get
            Return _selectedFilterTime
        End Get
        Set
            If Not Value = _selectedFilterTime Then
                _selectedFilterTime = Value
                OnPropertyChanged(NameOf(SelectedFilterTime))
                SetStartAndEndDate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The start and end are stored directly, without dropping the time and without a
    ''' recalculation. The interval only follows the span and period after one of the two selections
    ''' changes. If the service is Nothing, the span labels are Nothing.
    ''' </summary>
    Public Sub New(intervalStart As Date, intervalEnd As Date, localizationService As Services.IViewModelStringsService)

        MyBase.New()
        _intervalEnd = intervalEnd
        _intervalStart = intervalStart

        _filterSpans = New List(Of NameValuePair(Of FilterTimeSpans)) From
        {
            New NameValuePair(Of FilterTimeSpans)(localizationService?.Week, FilterTimeSpans.Week),
            New NameValuePair(Of FilterTimeSpans)(localizationService?.Month, FilterTimeSpans.Month),
            New NameValuePair(Of FilterTimeSpans)(localizationService?.Year, FilterTimeSpans.Year)
        }

    End Sub

    ''' <summary>
    ''' Raised once at the end of each recalculation, after both interval ends have been written.
    ''' </summary>
    Public Event SelectedRangeChanged()

    Protected Overridable Sub SetStartAndEndDate()

        ' For a span value not listed here, the interval stays as it was, but the event is still
        ' raised.
        Select Case _selectedFilterSpan
            Case FilterTimeSpans.Week 'Wochen
                Select Case _selectedFilterTime
                    Case FilterTimeSpanActualities.PreviousPrevious
                        ' If today is a Wednesday, GetFirstDayOfWeek goes back 2 days to this
                        ' Monday, and -14 then gives the Monday two weeks earlier.
                        IntervalStart = GetFirstDayOfWeek(Date.Now).AddDays(-14)
                    Case FilterTimeSpanActualities.Previous, FilterTimeSpanActualities.LastYet
                        IntervalStart = GetFirstDayOfWeek(Date.Now).AddDays(-7)
                    Case FilterTimeSpanActualities.Current
                        IntervalStart = GetFirstDayOfWeek(Date.Now)
                    Case FilterTimeSpanActualities.Next
                        IntervalStart = GetFirstDayOfWeek(Date.Now).AddDays(7)
                    Case FilterTimeSpanActualities.Selected
                        IntervalStart = GetFirstDayOfWeek(_selectedDay)
                End Select

                ' This reads the field that the property set just updated. Monday plus 6 days
                ' gives Sunday.
                IntervalEnd = _intervalStart.AddDays(6)

            Case FilterTimeSpans.Month 'Monate
                Select Case _selectedFilterTime
                    Case FilterTimeSpanActualities.PreviousPrevious
                        ' Starting from day 1 lets AddMonths roll across year boundaries. In
                        ' January, -2 gives 1 November of the previous year.
                        IntervalStart = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-2)
                    Case FilterTimeSpanActualities.Previous, FilterTimeSpanActualities.LastYet
                        IntervalStart = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-1)
                    Case FilterTimeSpanActualities.Current
                        IntervalStart = New Date(Date.Now.Year, Date.Now.Month, 1)
                    Case FilterTimeSpanActualities.Next
                        IntervalStart = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(1)
                    Case FilterTimeSpanActualities.Selected
                        IntervalStart = New Date(_selectedDay.Year, _selectedDay.Month, 1)

                End Select

                ' DaysInMonth supplies the last day of the month, so a leap-year February ends on
                ' the 29th.
                IntervalEnd = New Date(_intervalStart.Year, _intervalStart.Month, Date.DaysInMonth(_intervalStart.Year, _intervalStart.Month))

            Case FilterTimeSpans.Year 'Jahre
                Select Case _selectedFilterTime
                    Case FilterTimeSpanActualities.PreviousPrevious
                        IntervalStart = New Date(Date.Now.Year - 2, 1, 1)
                    Case FilterTimeSpanActualities.Previous, FilterTimeSpanActualities.LastYet
                        IntervalStart = New Date(Date.Now.Year - 1, 1, 1)
                    Case FilterTimeSpanActualities.Current
                        IntervalStart = New Date(Date.Now.Year, 1, 1)
                    Case FilterTimeSpanActualities.Next
                        IntervalStart = New Date(Date.Now.Year + 1, 1, 1)
                    Case FilterTimeSpanActualities.Selected
                        IntervalStart = New Date(_selectedDay.Year, 1, 1)

                End Select

                IntervalEnd = New Date(_intervalStart.Year, 12, 31)
        End Select

        ' For LastYet, this replaces the end in every span with yesterday, giving a range from the
        ' previous period's start up to yesterday. On a Monday in the week span, yesterday is
        ' Sunday, which is the same as the normal end.
        If _selectedFilterTime = FilterTimeSpanActualities.LastYet Then
            IntervalEnd = Date.Today.AddDays(-1)
        End If

        RaiseEvent SelectedRangeChanged()

    End Sub

    ''' <summary>
    ''' Weeks start on Monday. Each named day steps back to that Monday at midnight, for example
    ''' Sunday goes back 6 days. The Case Else branch returns the day with its time unchanged.
    ''' </summary>
    Protected Shared Function GetFirstDayOfWeek(day As Date) As Date

        Select Case day.DayOfWeek
            Case DayOfWeek.Friday
                Return day.Date.AddDays(-4)
            Case DayOfWeek.Monday
                Return day.Date
            Case DayOfWeek.Saturday
                Return day.Date.AddDays(-5)
            Case DayOfWeek.Sunday
                Return day.Date.AddDays(-6)
            Case DayOfWeek.Thursday
                Return day.Date.AddDays(-3)
            Case DayOfWeek.Tuesday
                Return day.Date.AddDays(-1)
            Case DayOfWeek.Wednesday
                Return day.Date.AddDays(-2)
            Case Else
                Return day
        End Select

    End Function

End Class
