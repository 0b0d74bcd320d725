' Loads the bookings linked to one team and supplies the link data for new bookings.
' LoadTeamBookings reads them on a background task, sorts them by day and booking number and hands
' them to SetAllLinkedBookings, or an empty list on failure. The context delegate is queried at
' each check, so creation follows the caller's current team.
Imports HumanResourcesEnums
Imports Models
Imports Models.Cashbook
Imports Models.Solrotro
Imports DevExpressHelpers
Imports ViewModels.Services
Imports ViewModels.Cashbook

Namespace Solrotro.Cashbook
	Public Class TeamBookingsViewModel
		Inherits BookingsViewModelBase

		Public Class TeamBookingContextData
			Public TeamId As Guid
		End Class

		Private _repository As ISolrotroUnitOfWork
		Private _services As IServicesFactory
		Private _getTeamBookingContextData As Func(Of TeamBookingContextData)

		Public Sub New(repository As ISolrotroUnitOfWork, getTeamContextData As Func(Of TeamBookingContextData),
					   Optional services As IServicesFactory = Nothing,
					   Optional commands As ISolrotroCommandFactory = Nothing)
			MyBase.New(repository, services, commands)

			_repository = ArgumentNull(repository)
			_services = services
			_getTeamBookingContextData = getTeamContextData
		End Sub

		Public Overrides ReadOnly Property CanCreateBooking As Boolean
			Get
				' False when no delegate was passed or it returns Nothing.
				Return _getTeamBookingContextData?.Invoke() IsNot Nothing
			End Get
		End Property

		Public Overrides ReadOnly Property CanCreateBookingsFromTemplate As Boolean
			Get
				Return CanCreateBooking
			End Get
		End Property

		Protected Overrides Function GetBookingContextData() As BookingContextData
			Dim contextData = _getTeamBookingContextData.Invoke()
			' Team bookings carry only the link type and team id; partner and project ids stay
			' unset.
			Return New BookingContextData With {
					.LinkType = BuchungLinkTypen.Team,
					.LinkUID = contextData.TeamId
			}
		End Function

		Private Function GetBookings(teamId As Guid) As IList(Of Booking)
			Dim bookings As IList(Of Booking) = _repository.Bookings.GetTeamBookings(teamId)
			Return bookings.OrderBy(Function(booking) booking.Day).ThenBy(Function(booking) booking.BookingNumber).ToList
		End Function

		Public Async Function LoadTeamBookings(teamId As Guid) As Task
			Try
				_services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingBookings)

				BusyOperations += 1

				' GetBookings runs on a pool thread; the await resumes on the caller's captured
				' context before the list is set.
				SetAllLinkedBookings(Await Task.Factory.StartNew(Function() GetBookings(teamId)))

			Catch ex As Exception
				SetAllLinkedBookings(New Booking() {})

				_services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingBookingData, ex, NameOf(LoadTeamBookings))
			Finally
				_services?.GetLoadingNotificationService()?.EndLoading(Me)

				' Runs on success and failure, keeping BusyOperations balanced with the increment
				' above.
				BusyOperations -= 1
			End Try
		End Function
	End Class
End Namespace
