' Chooses how a meeting list is grouped: by date, by category or by group.
Namespace MeetingManagement
	Public Enum MeetingListGroupTypes
		[Date]
		Category
		Group
	End Enum
End Namespace
