Namespace Cashbook
  ''' <summary>
  ''' Base of the booking lists; Groupings are the accounts its bookings are grouped by.
  ''' </summary>
  Partial Public Class BookingsViewModelBase

    Public Enum Groupings
      CongaAccount
      BookingAccount
    End Enum

  End Class
End Namespace
