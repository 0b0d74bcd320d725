' Loads the bookings linked to one project and supplies the link data for new bookings.
' LoadProjectBookings reads them on a background task, sorts them and hands them to
' SetAllLinkedBookings, or an empty list on failure. The context delegate is queried at each
' check, so creation follows the caller's current project.
Imports HumanResourcesEnums
Imports Models
Imports Models.Cashbook
Imports Models.Solrotro
Imports DevExpressHelpers
Imports ViewModels.Services
Imports ViewModels.Cashbook

Namespace Solrotro.Cashbook
	Public Class ProjectBookingsViewModel
		Inherits BookingsViewModelBase

		''' <summary>
		''' ProjectId feeds both LinkUID and ProjectId of the booking context; CustomerId becomes
		''' PartnerId.
		''' </summary>
		Public Class ProjectBookingContextData
			Public ProjectId As Guid
			Public CustomerId As Guid
		End Class

		Private _repository As ISolrotroUnitOfWork
		Private _services As IServicesFactory
		Private _getProjectBookingContextData As Func(Of ProjectBookingContextData)

		Public Sub New(repository As ISolrotroUnitOfWork, getProjectContextData As Func(Of ProjectBookingContextData),
					   Optional services As IServicesFactory = Nothing,
					   Optional commands As ISolrotroCommandFactory = Nothing)

			MyBase.New(repository, services, commands)

			_repository = ArgumentNull(repository)
			_services = services
			_getProjectBookingContextData = getProjectContextData
		End Sub

		Public Overrides ReadOnly Property CanCreateBooking As Boolean
			Get
				' False when no delegate was passed or it returns Nothing, so a missing project
				' disables creation rather than failing.
				Return _getProjectBookingContextData?.Invoke() IsNot Nothing
			End Get
		End Property

		Public Overrides ReadOnly Property CanCreateBookingsFromTemplate As Boolean
			Get
				Return CanCreateBooking
			End Get
		End Property

		Protected Overrides Function GetBookingContextData() As BookingContextData
			' Expects the delegate to return a context, which CanCreateBooking reports.
			Dim contextData = _getProjectBookingContextData.Invoke()
			Return New BookingContextData With {.LinkType = BuchungLinkTypen.Project,
					.LinkUID = contextData.ProjectId,
					.PartnerId = contextData.CustomerId,
					.ProjectId = contextData.ProjectId
			}
		End Function

		Private Function GetBookings(projectId As Guid) As IList(Of Booking)
			Dim bookings As IList(Of Booking) = _repository.Bookings.GetProjectBookings(projectId)
			' Sorts by day, then by booking number within a day: (day 5, #2), (day 3, #15), (day
			' 3, #12) become #12, #15, #2.
			Return bookings.OrderBy(Function(booking) booking.Day).ThenBy(Function(booking) booking.BookingNumber).ToList
		End Function

		Public Async Function LoadProjectBookings(projectId As Guid) As Task
			Try
				_services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingBookings)

				BusyOperations += 1

				SetAllLinkedBookings(Await Task.Factory.StartNew(Function() GetBookings(projectId)))

			Catch ex As Exception
				' Clears earlier bookings so a failed load shows none.
				SetAllLinkedBookings(New Booking() {})

				_services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingBookingData, ex, NameOf(LoadProjectBookings))
			Finally
				_services?.GetLoadingNotificationService()?.EndLoading(Me)

				BusyOperations -= 1
			End Try
		End Function
	End Class
End Namespace
