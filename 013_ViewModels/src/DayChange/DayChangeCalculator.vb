Imports HumanResourcesEnums
Imports Models.DayChange

Namespace DayChange
''' <summary>
''' Finds the plans booked on another day than their business's day change gives them. With
''' Vortag a time that starts before the change time belongs to the day before; with NaechsterTag
''' a time that starts at or after it belongs to the next day.
''' </summary>
Public Class DayChangeCalculator

    ''' <summary>
    ''' Returns the plan id and the booking date it should have, for each time whose booking date
    ''' differs. Times without a start or of a business missing from hours are left alone.
    ''' </summary>
    Public Function GetWrongPlans(times As IEnumerable(Of Time), hours As Dictionary(Of Guid, Tuple(Of TimeSpan, Tageswechseltypen))) As Dictionary(Of Guid, Date)
        Dim result As New Dictionary(Of Guid, Date)
        Dim dayChange As Tuple(Of TimeSpan, Tageswechseltypen) = Nothing
        For Each time In times
            If Not time.StartDate.HasValue OrElse Not hours.TryGetValue(time.BusinessUID, dayChange) Then Continue For
            Dim start = time.StartDate.Value
            Dim bookingDate = start.Date
            If dayChange.Item2 = Tageswechseltypen.Vortag AndAlso start.TimeOfDay < dayChange.Item1 Then
                bookingDate = bookingDate.AddDays(-1)
            ElseIf dayChange.Item2 = Tageswechseltypen.NaechsterTag AndAlso dayChange.Item1 > TimeSpan.Zero AndAlso start.TimeOfDay >= dayChange.Item1 Then
                bookingDate = bookingDate.AddDays(1)
            End If
            If time.BookingDate.Date <> bookingDate Then result(time.PlanUID) = bookingDate
        Next
        Return result
    End Function

End Class
End Namespace
