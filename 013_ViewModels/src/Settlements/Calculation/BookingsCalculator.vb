' Adds up income minus expenses for the employment's bookings that pass the model's account
' filters, and returns the total with one BookingResult per booking it counts. Calculate checks
' each booking with IsBookingOk and can flip the sign of negative or positive amounts, depending
' on the model's NegateValues setting. AreEqual comes from the EntityCalculator base class.
Imports Models.Settlements

Namespace Settlements.Calculation

  ''' <summary>
  ''' Berechnet die Buchungen
  ''' </summary>
  Friend Class BookingsCalculator
    Inherits EntityCalculator

    ''' <summary>
    ''' Returned when there are no bookings; every such call gets this same zero value and empty
    ''' array.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RESULT As (value As Decimal, bookings As IList(Of BookingResult)) = (0D, New BookingResult() {})

    ''' <summary>
    ''' Berechnet die Buchungen
    ''' </summary>
    ''' <param name="employment">Employment</param>
    ''' <param name="assignment">Zuweisung</param>
    ''' <returns>Wert und Buchungen</returns>
    Public Function Calculate(employment As Employment, assignment As ModelAssignment) As (value As Decimal, bookings As IList(Of BookingResult))

      ' Checks for Nothing before Count, so an employment without a booking list gives a zero
      ' result instead of failing.
      If employment.Bookings Is Nothing OrElse employment.Bookings.Count = 0 Then Return EMPTY_RESULT

      Dim sum As Decimal = 0
      Dim bookingResults As New List(Of BookingResult)

      Dim model As SettlementModel = assignment.Model

      ' NegateValues holds only one setting, so at most one of these flags is true. For example,
      ' with Negative set, income 20 and expenses 50 gives -30, which becomes 30, while a positive
      ' amount is left as it is.
      Dim negateNegative As Boolean = model.NegateValues = HumanResourcesEnums.WerteUmkehren.Negative
      Dim negatePositive As Boolean = model.NegateValues = HumanResourcesEnums.WerteUmkehren.Positive

      For Each booking In employment.Bookings

        If Not IsBookingOk(booking, model) Then Continue For

        Dim value As Decimal = booking.Income - booking.Expenses

        If (value < 0 AndAlso negateNegative) OrElse (value > 0 AndAlso negatePositive) Then
          value *= -1
        End If

        sum += value
        bookingResults.Add(New BookingResult(booking, value))

      Next
      Return (sum, bookingResults)

    End Function

    ''' <summary>
    ''' Prüft, ob die Buchung einbezogen werden soll
    ''' </summary>
    ''' <param name="booking">Auszuwertende Buchung</param>
    ''' <param name="model">Abrechnungsmodell</param>
    ''' <returns>True, wenn einzubeziehen</returns>
    Private Shared Function IsBookingOk(booking As Booking, model As SettlementModel) As Boolean

      ' Each filter applies only when the model sets it. If UseAccountsFilter is True but
      ' BookingAccounts is Nothing, no booking passes. Category and group use AreEqual, so a model
      ' id that is set never matches a booking whose id is empty.
      Return (Not model.MoneyAccountId.HasValue OrElse booking.MoneyAccountId = model.MoneyAccountId.Value) AndAlso
             (Not model.UseAccountsFilter OrElse (model.BookingAccounts IsNot Nothing AndAlso model.BookingAccounts.Contains(booking.AccountId))) AndAlso
             (Not model.AccountCategoryId.HasValue OrElse AreEqual(booking.AccountCategoryId, model.AccountCategoryId)) AndAlso
             (Not model.AccountGroupId.HasValue OrElse AreEqual(booking.AccountGroupId, model.AccountGroupId))

    End Function

  End Class

End Namespace
