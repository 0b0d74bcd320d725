Imports DevExpressHelpers
Imports ExtensionMethods
Imports HumanResources.Services
Imports Models.Common
Imports Models.MeetingManagement
Imports Models.Solrotro
Imports Models.Solrotro.Calendar
Imports ViewModels.Solrotro.Calendar
Imports ViewModels.Services

Namespace Solrotro.Calendar
	Partial Public Class CalendarViewModel
		Inherits ViewModelBase
		''' <summary>
		''' Without services no employment id is found, so nothing is ever loaded.
		''' </summary>
		Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
			' The repository is mandatory because every Get*Items call goes through it; services
			' may stay Nothing.
			If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
			_repository = repository
			_services = services
		End Sub
		Private _repository As ISolrotroUnitOfWork
		Private _services As IServicesFactory


		Public Event CalendarItemsChanged(sender As Object)
		Private Sub OnCalendarItemsChanged()
			RaiseEvent CalendarItemsChanged(Me)
		End Sub
		''' <summary>
		''' GetLoadingRanges reads LoadedFrom and LoadedUntil from whichever collection is current,
		''' so replacing it through CalendarItems changes which range counts as already loaded.
		''' </summary>
		Private _calendarItems As New CalendarItemCollection
		Public Property CalendarItems As CalendarItemCollection
			Get
				Return Me._calendarItems
			End Get
			Set(value As CalendarItemCollection)
				If Not Object.Equals(Me._calendarItems, value) Then
					Me._calendarItems = value
					OnPropertyChanged(NameOf(CalendarItems))
				End If
			End Set
		End Property
		''' <summary>
		''' Meetings, holidays and special days are queried for the same range, and Union drops
		''' items that CalendarItem's default equality treats as equal. The Select projections and
		''' the Union are deferred, so they run only when AddItems enumerates the result.
		''' </summary>
		Private Function GetItems(employmentId As Guid, startDate As DateTime, endDate As DateTime) As IEnumerable(Of CalendarItem)
			Dim meetingDayItems As IEnumerable(Of CalendarItem) = GetMeetingDayItems(employmentId, startDate, endDate)
			Dim holidayItems As IEnumerable(Of CalendarItem) = GetHolidayItems(employmentId, startDate, endDate)
			Dim specialDayItems As IEnumerable(Of CalendarItem) = GetSpecialDayItems(employmentId, startDate, endDate)

			Return meetingDayItems.Union(holidayItems).Union(specialDayItems)
		End Function
		''' <summary>
		''' CalendarItemsChanged fires after every call, including an empty batch.
		''' </summary>
		Private Sub AddCalendarItems(items As IEnumerable(Of CalendarItem))
			_calendarItems.AddItems(items)
			OnCalendarItemsChanged()
		End Sub
		''' <summary>
		''' Marks "nothing to load"; ValueTuple equality compares both dates.
		''' </summary>
		Private Shared EmptyDateRange As (Date, Date) = (Date.MinValue, Date.MinValue)
		Private Function GetLoadingRanges(from As Date, until As Date) As (Date, Date)


			' On the first load nothing is trimmed: the whole request is returned, and neither
			' bound is set here.
			If _calendarItems.LoadedFrom Is Nothing AndAlso _calendarItems.LoadedUntil Is Nothing Then
				Return (from, until)
			End If

			' Loaded days 10–20, request from day 5: loads 5–10, ignoring until, and moves
			' LoadedFrom to 5.
			If from < _calendarItems.LoadedFrom Then
				' If only one bound is set, comparing with the missing one yields Nothing, which
				' If treats as false. So .Value is read only on a bound that is set.
				Dim result = (from, _calendarItems.LoadedFrom.Value)
				_calendarItems.LoadedFrom = from
				Return result
			ElseIf from > _calendarItems.LoadedUntil Then
				' Loaded days 10–20, request 25–30: loads 20–30, which also fills the gap 21–24,
				' and LoadedUntil becomes 30.
				Dim result = (_calendarItems.LoadedUntil.Value, until)
				_calendarItems.LoadedUntil = until
				Return result
			Else
				' A request starting inside the loaded range loads nothing, whatever its end.
				Return EmptyDateRange

			End If

		End Function
		Private Function GetSpecialDayItems(employmentId As Guid, from As Date, until As Date) As IEnumerable(Of CalendarItem)
			' Priority comes from the special day itself, unlike holidays.
			Dim items As IList(Of SpecialDay) = _repository.SpecialDays.GetSpecialDays(employmentId, from, until)
			Return items.Select(Function(item) New CalendarItem With {
				    .Color = item.Color,
				    .Day = item.Day.Date,
				    .Id = item.Id,
				    .Name = item.Name,
				    .Priority = item.Priority,
				    .Typ = CalendarItemTyp.SpecialDay
				})

		End Function
		Private Function GetMeetingDayItems(employmentId As Guid, from As Date, until As Date) As IEnumerable(Of CalendarItem)
			' The employment id and both dates form the meeting filter, and the category sort id
			' becomes the priority.
			Dim items As IEnumerable(Of ListMeeting) = _repository.MeetingListRepository.GetMeetings(New MeetingListFilter With {
			    .EmploymentID = employmentId,
			    .EndDate = until,
				.StartDate = from
				})
			Return items.Select(Function(item) New CalendarItem With {
				.Color = item.CategoryColor _
				, .Day = item.Day.Date _
				, .Id = item.MeetingUID _
				, .Name = item.Title _
				, .Priority = item.CategorySortId _
				, .Typ = CalendarItemTyp.MeetingDay _
				})

		End Function
		Private Function GetHolidayItems(employmentId As Guid, from As Date, until As Date) As IEnumerable(Of CalendarItem)
			Dim items As IEnumerable(Of Holiday) = _repository.Holidays.GetEmploymentHolidays(employmentId, from, until)
			' Priority is not set, so holidays keep its default value.
			Return items.Select(Function(item) New CalendarItem With {
				 .Color = item.Color,
				.Day = item.Day.Date _
				, .Id = item.HolidayUID _
				, .Name = item.Name _
				, .Typ = CalendarItemTyp.Holiday _
				})

		End Function
		Public Async Sub LoadDayItemsInBackground(from As Date, until As Date)
			' Without a lazy-loading service, including when services is Nothing, the call falls
			' through to LoadDayItems.
			Dim lazy = _services?.GetLazyLoadingService
			If lazy IsNot Nothing Then


				Try
					Dim employmentId? As Guid = _services?.GetEnvironmentProvider?.GetUserEmploymentId
					If employmentId Is Nothing Then Return
					' Loads the whole requested range each time; overlaps are dropped by Id in the
					' collection.
					lazy.AddLazyJobToStack(Of IEnumerable(Of CalendarItem))(Function() GetItems(employmentId.Value, from, until), AddressOf AddCalendarItems)
					Return
				Catch ex As Exception

				End Try
				' An exception while reading the employment id or queuing the job ends the call
				' here, without the LoadDayItems fallback.
				Return
			End If
			' As an Async Sub this cannot be awaited by callers, and LoadDayItems handles its own
			' exceptions.
			Await LoadDayItems(from, until)
		End Sub
		Public Async Function LoadDayItems(from As Date, until As Date) As Task
			With Me
				Try
					' Decremented in Finally, so the early Returns still leave the count balanced.
					.BusyOperations += 1
					' Runs before the employment check, so the recorded range moves even when
					' nothing is then loaded.
					Dim loadingRanges = GetLoadingRanges(from, until)
					Dim employmentId? As Guid = _services?.GetEnvironmentProvider?.GetUserEmploymentId
					If employmentId Is Nothing Then Return
					' Object.Equals compares the boxed tuples by value, so only a (MinValue,
					' MinValue) range stops the load here.
					If Object.Equals(loadingRanges, EmptyDateRange) Then Return
					Dim items As IEnumerable(Of CalendarItem) =
						Await Task.Factory.StartNew(Function() GetItems(employmentId.Value, loadingRanges.Item1, loadingRanges.Item2))
					AddCalendarItems(items)
				Catch ex As Exception
					' Without services or a handler the exception is dropped.
					_services?.GetExceptionHandler?.
						HandleException(_services?.GetLocalizationService?.ErrorLoadingData,
										ex,
										NameOf(LoadDayItems))
				Finally
					.BusyOperations -= 1
				End Try
			End With
		End Function


	End Class
End Namespace
