' Lists the cashbook bookings linked to one event, on top of a shared bookings base class.
' Choosing an event stores its id and loads its bookings on a background task, sorted, into the
' base list. Clearing the event empties the list. The stored id decides whether bookings can be
' created and supplies the link for new bookings, so GetBookingContextData depends on an id being
' set, which the Can properties check.
Imports HumanResourcesEnums
Imports Models.Cashbook
Imports Models.Events
Imports ViewModels.Services

Namespace EventManagement
    Public Class BookingsViewModel
        Inherits Cashbook.BookingsViewModelBase

        Private _repository As IEventsUnitOfWork
        Private _services As IServicesFactory
        Private _commands As IEventModuleCommandsFactory
        Private _eventId As Guid?

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory)
            MyBase.New(repository, services, commands)
            _repository = repository
            _services = services
            _commands = commands
        End Sub

        Public Overrides ReadOnly Property CanCreateBooking As Boolean
            Get
                ' Both an event and a money account are needed; _eventId is set by
                ' LoadBookingsAsync and cleared when the event becomes null.
                Return _eventId.HasValue AndAlso Not MyBase._selectedMoneyAccount Is Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property CanCreateBookingsFromTemplate As Boolean
            Get
                Return Not MyBase._selectedMoneyAccount Is Nothing AndAlso _eventId.HasValue AndAlso _commands.GetSelectBookingTemplatesCommand() IsNot Nothing
            End Get
        End Property

        Protected Overrides Function GetBookingContextData() As Cashbook.BookingsViewModelBase.BookingContextData
            ' _eventId.Value throws when no event is loaded, so callers rely on CanCreateBooking
            ' being true first.
            Return New BookingContextData() With {.LinkType = BuchungLinkTypen.Veranstaltung, .LinkUID = _eventId.Value}
        End Function

        Private Function GetBookings(eventId As Guid) As IList(Of Booking)
            ' Sorts by day-report group, then day, then booking number; ToList runs the query on
            ' the background task.
            Return _repository.Bookings.GetEventBookings(eventId).OrderBy(Function(booking) booking.DayReportGroupSortId).
                ThenBy(Function(booking) booking.Day).
                ThenBy(Function(booking) booking.BookingNumber).ToList()
        End Function

        Public Async Function LoadBookingsAsync(eventId As Guid) As Task
            ' Stored before loading, so a failed load still leaves creation enabled for this
            ' event.
            _eventId = eventId

            Try
                ' A counter rather than a flag, so overlapping loads keep the busy state until the
                ' last one finishes.
                BusyOperations += 1

                SetAllLinkedBookings(Await Task.Factory.StartNew(Function() GetBookings(eventId)))
            Catch ex As Exception
                ' On failure the list is emptied before the error is reported; missing handler or
                ' localization services skip the report.
                SetAllLinkedBookings(New Booking() {})

                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingBookingData, ex, NameOf(LoadBookingsAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Sub HandleSelectedEventChanged(ev As [Event])
            ' A null event clears the selection and the list, so no booking can be created.
            If ev Is Nothing Then
                _eventId = Nothing
                SetAllLinkedBookings(New Booking() {})
                Return
            End If
            Await LoadBookingsAsync(ev.EventUID)
        End Sub
    End Class
End Namespace
