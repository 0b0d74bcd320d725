Imports Models.Grouping

Namespace Grouping
	''' <summary>
	''' Groups items by how far their date lies from today: the days around today one by one, then
	''' the rest of this week, the next two weeks and the rest of this month, then the next month and
	''' later (the same backwards). Weeks start on Monday.
	''' </summary>
	Public Class DateGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of IDateGroupable)

		Public Sub New()
			' No caption is needed, because each item gets an id built from its type and so none
			' falls into the empty group.
			MyBase.New(Nothing)
		End Sub

		Public Sub SetGroupings(items As IEnumerable(Of IDateGroupable)) Implements IGroupService(Of IDateGroupable).SetGroupings
			ClearGroupings(items)
			' Today is read once, so all items are judged against the same day even if the loop
			' crosses midnight.
			Dim today = Date.Today
			For Each item In items
				Dim type = GetGroupingType(item.Groupable_Date, today)
				item.Groupable_Type = type
				' The id is built from the type's number, so items of one type share a group and
				' different types stay apart. The same number is the sort, which orders the groups
				' by the enum's order.
				SetGroup(item, New Guid(CInt(type), 0, 0, New Byte(7) {}), GetCaption(type), CInt(type), 0)
			Next
		End Sub

		Public Function GetGroupings(items As IEnumerable(Of IDateGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of IDateGroupable).GetGroupings
			Return GetFirstOfEachGroup(items, Me)
		End Function

		Public Shared Function GetGroupingType(day As Date, today As Date) As DateGroupingTypes
			' The time of day is dropped, so only calendar days count.
			Dim days = (day.Date - today.Date).Days
			' Gives the days back to Monday: Monday 0, Tuesday 1, Sunday 6, since (DayOfWeek + 6)
			' Mod 7 moves Sunday to the end of the week.
			Dim mondayOf = Function(d As Date) d.Date.AddDays(-((d.DayOfWeek + 6) Mod 7))
			' Both Mondays are week starts, so their difference is a multiple of 7 and the
			' division is exact.
			Dim weeks = (mondayOf(day) - mondayOf(today)).Days \ 7
			' Counts calendar months apart. For example, from December to the following January it
			' gives 12 + 1 - 12 = 1.
			Dim months = (day.Year - today.Year) * 12 + day.Month - today.Month
			' The checks run in order, so the nearer grouping wins. A date two days ahead is
			' DayAfterTomorrow even when it falls in next week. A date in next week is NextWeek
			' even when it falls in next month. For example, with today a Wednesday and the date
			' the following Saturday, days is 3 and the Monday is the same, so weeks is 0 and the
			' result is NextCurrentWeek.
			Select Case True
				Case days = 0 : Return DateGroupingTypes.Today
				Case days = 1 : Return DateGroupingTypes.Tomorrow
				Case days = 2 : Return DateGroupingTypes.DayAfterTomorrow
				Case days = -1 : Return DateGroupingTypes.Yesterday
				Case days = -2 : Return DateGroupingTypes.DayBeforeYesterday
				Case weeks = 0 : Return If(days > 0, DateGroupingTypes.NextCurrentWeek, DateGroupingTypes.LastCurrentWeek)
				Case weeks = 1 : Return DateGroupingTypes.NextWeek
				Case weeks = 2 : Return DateGroupingTypes.WeekAfterNext
				Case weeks = -1 : Return DateGroupingTypes.LastWeek
				Case weeks = -2 : Return DateGroupingTypes.PenultimateWeek
				Case months = 0 : Return If(days > 0, DateGroupingTypes.NextCurrentMonth, DateGroupingTypes.LastCurrentMonth)
				Case months = 1 : Return DateGroupingTypes.NextMonth
				Case months = -1 : Return DateGroupingTypes.LastMonth
				Case Else : Return If(days > 0, DateGroupingTypes.Newer, DateGroupingTypes.Older)
			End Select
		End Function

		''' <summary>
		''' The captions that DateGroupingTypes documents for its members.
		''' </summary>
		Private Shared Function GetCaption(type As DateGroupingTypes) As String
			Select Case type
				Case DateGroupingTypes.Newer : Return "Neuere"
				Case DateGroupingTypes.NextMonth : Return "Nächster Monat"
				Case DateGroupingTypes.NextCurrentMonth : Return "Nächsten Monate"
				Case DateGroupingTypes.WeekAfterNext : Return "Übernächste Woche"
				Case DateGroupingTypes.NextWeek : Return "Nächste Woche"
				Case DateGroupingTypes.NextCurrentWeek : Return "Nächste Wochen"
				Case DateGroupingTypes.DayAfterTomorrow : Return "Übermorgen"
				Case DateGroupingTypes.Tomorrow : Return "Morgen"
				Case DateGroupingTypes.Today : Return "Heute"
				Case DateGroupingTypes.Yesterday : Return "Gestern"
				Case DateGroupingTypes.DayBeforeYesterday : Return "Vorgestern"
				Case DateGroupingTypes.LastCurrentWeek : Return "Letzte Wochen"
				Case DateGroupingTypes.LastWeek : Return "Letzte Woche"
				Case DateGroupingTypes.PenultimateWeek : Return "Vorletzte Woche"
				Case DateGroupingTypes.LastCurrentMonth : Return "Letzte Monate"
				Case DateGroupingTypes.LastMonth : Return "Letzter Monat"
				Case Else : Return "Ältere"
			End Select
		End Function

	End Class
End Namespace
