' Pairs a booking's id, day and amounts with the settlement value computed for it; the constructor
' copies these from a Booking.
Namespace Settlements

    Public Class BookingResult

#Region "Booking Information"

        Sub New()

        End Sub

        Public Sub New(booking As Booking, value As Decimal)
            BookingId = booking.Id
            Day = booking.Day
            Expenses = booking.Expenses
            Income = booking.Income
            Me.Value = value
        End Sub

        Public Property BookingId As Guid
        Public Property Day As DateTime
        Public Property Expenses As Single
        Public Property Income As Single

#End Region

#Region "Settlement Information"

        Public Property Value As Decimal
        ''' <summary>
        ''' Neither constructor sets this, so it stays Nothing until assigned elsewhere.
        ''' </summary>
        Public Property DatabaseValueChangedAt As DateTime?

#End Region

    End Class

End Namespace
