' Sets how events are searched: current ones, or a range of the last or next days, weeks or
' months.
Namespace EventManagement.Search
	Public Enum SearchEventMode
		Current
		SelectedTimeRange
	End Enum

	Public Enum SearchEventTimeRange
		Last
		[Next]
	End Enum

	Public Enum SearchEventTimeValue
		Days
		Weeks
		Month
	End Enum
End Namespace
