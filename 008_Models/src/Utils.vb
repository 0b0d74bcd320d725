''' <summary>
''' Shared helpers. GetCorrectedBookingDate maps startDate to a working day using the day-change
''' time. Vorlauf moves times from the change onward to the next day, so 22:30 with a change at
''' 22:00 gives the next day, and Nachlauf moves earlier times to the previous day. A bookingDate on
''' that day is returned with its time, otherwise the day at midnight is returned. GetCuttedString
''' truncates to maxLength and leaves blank or short input unchanged.
''' </summary>
Friend Class Utils

    Public Shared Function GetCorrectedBookingDate(startDate As Date, bookingDate As Date, dayChange As TimeSpan, dayChangeTyp As HumanResourcesEnums.Tageswechseltypen) As Date

        Dim selectedDayChange = startDate.Date.Add(dayChange)
        Dim dueDate As Date

        Select Case dayChangeTyp
            Case HumanResourcesEnums.Tageswechseltypen.Vorlauf
                dueDate = If(startDate < selectedDayChange, startDate.Date, startDate.Date.AddDays(1))
            Case HumanResourcesEnums.Tageswechseltypen.Nachlauf
                dueDate = If(startDate >= selectedDayChange, startDate.Date, startDate.Date.AddDays(-1))
            Case Else
                dueDate = startDate.Date
        End Select

        If dueDate.Date = bookingDate.Date Then Return bookingDate
        Return dueDate
    End Function


    Public Shared Function GetCuttedString(value As String, maxLength As Integer) As String

        If String.IsNullOrWhiteSpace(value) OrElse value.Length <= maxLength Then
            Return value
        End If

        Return value.Substring(0, maxLength)

    End Function

End Class
