Namespace Validation
    Public Class Employments

        ''' <summary>
        ''' Überprüft ob der übergebene Status den angegebenen Zeitraum umschließt.
        ''' </summary>
        ''' <param name="state">Status</param>
        ''' <param name="trialFrom">Probezeit Start</param>
        ''' <param name="trialUntil">Probezeit Ende</param>
        ''' <param name="validationDay">Optional: Stichtag, wenn nicht angegeben, dann wird DateTime.Now verwendet</param>
        ''' <returns>true oder false</returns>
        Public Shared Function IsEmploymentOk(state As Integer, employmentFrom As Date?, employmentUntil As Date?, trialFrom As Date?, trialUntil As Date?, Optional validationDay As Date? = Nothing) As Boolean

            Dim now = If(validationDay, DateTime.Now)
            ' A missing bound counts as met, so an open-ended period passes. The comparisons
            ' include the time of day, so an end stored at midnight fails for any later time on
            ' that day.
            Dim trialFromOkay = If(Not trialFrom.HasValue, True, trialFrom.Value <= now)

            Dim trialUntilOkay = If(Not trialUntil.HasValue, True, trialUntil.Value >= now)
            Dim employmentFromOkay = If(Not employmentFrom.HasValue, True, employmentFrom.Value <= now)
            Dim employmentUntilOkay = If(Not employmentUntil.HasValue, True, employmentUntil.Value >= now)

            ' Only states 2 and 4 can pass; every other state returns False. Each state checks
            ' only its own pair of dates.
            Select Case state
                Case HumanResourcesEnums.Beschäftigungsstatus.Aktiv 'angestellt

                    If employmentFromOkay AndAlso employmentUntilOkay Then
                        Return True
                    End If

                Case HumanResourcesEnums.Beschäftigungsstatus.Probezeit  'probezeit

                    If trialFromOkay AndAlso trialUntilOkay Then Return True

            End Select

            Return False

        End Function


    End Class
End Namespace
