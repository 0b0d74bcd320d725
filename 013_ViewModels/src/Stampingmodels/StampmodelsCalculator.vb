' Turns a worktime's stamped start and end into booked times under a stamping model, and selects
' or computes break durations from the model's settings. Both time methods branch on the model's
' rounding mode and share RoundTime, which snaps the minute to an interval, and TruncTime, which
' drops seconds. The plan-bound modes compare against the worktime's planned start or end, and
' when that plan value is missing they write Date.MinValue back into the worktime. The two shared
' break methods read only the model and their arguments.
Imports HumanResourcesEnums
Imports Models.Employees
Imports Models.Stampingmodel
Imports ExtensionMethods
Imports ViewModels.Stampings

Namespace Stampingmodels
''' <summary>
''' Resolves the clock-in time from the stamped start according to the model's from-rounding mode.
''' The planned-start mode leaves model.FromRoundingMode as it is, so one model serves many
''' worktimes.
''' </summary>
Public Class StampmodelsCalculator
    Public Function GetRoundedFromTime(ByVal model As Stampingmodel, ByVal worktime As Worktime) As Date
        Select Case model.FromRoundingMode
            Case EVonZeitenRunden.Abgestempelt
                ' Returned as stamped, seconds included; only the rounding branches pass through
                ' TruncTime.
                Return worktime.StampedStart
            Case EVonZeitenRunden.MitAbrundung
                Return RoundTime(worktime.StampedStart, model.FromRoundingIntervall.GetValueOrDefault, model.FromRoundingOff.GetValueOrDefault)
            ' A stamp earlier than the planned start snaps to the planned start. Otherwise the
            ' stamp is rounded as in plain rounding.
            Case EVonZeitenRunden.MitAbrundungOrPlanbeginn
                ' A PlanStart of Nothing makes this comparison Nothing, which If treats as False,
                ' so a missing plan start takes the Else branch like Date.MinValue does.
                If Not worktime.PlanStart = Date.MinValue Then
                    If worktime.StampedStart < worktime.PlanStart Then
                        Return If(worktime.PlanStart, Date.MinValue)
                    Else
                        Return RoundTime(worktime.StampedStart, model.FromRoundingIntervall.GetValueOrDefault, model.FromRoundingOff.GetValueOrDefault)
                    End If
                Else
                    ' Writes Date.MinValue into the caller's worktime, a side effect of this call.
                    worktime.PlanStart = Date.MinValue
                    Return RoundTime(worktime.StampedStart, model.FromRoundingIntervall.GetValueOrDefault, model.FromRoundingOff.GetValueOrDefault)
                End If
            Case Else
                Return worktime.StampedStart
        End Select


    End Function

    ''' <summary>
    ''' Keeps the whole intervals in the minute and adds one more interval when the remainder
    ''' reaches roundOff. With intervall 15 and roundOff 8, minute 37 leaves remainder 7 and gives
    ''' 30, minute 38 leaves remainder 8 and gives 45, and minute 53 gives 60.
    ''' </summary>
    Private Function RoundTime(ByVal time As DateTime, ByVal intervall As Integer, ByVal roundOff As Integer) As Date
        Dim RoundedMinutes As Integer = 0
        ' If either setting is zero the minute is kept, so the result only loses its seconds.
        If intervall <> 0 And roundOff <> 0 Then
            RoundedMinutes = ((time.Minute \ intervall) + Math.Sign((time.Minute - (time.Minute \ intervall) * intervall) \ roundOff)) * intervall

        Else
            RoundedMinutes = time.Minute
        End If
        ' Rebuilds the time from the start of its hour plus RoundedMinutes, so a result of 60
        ' rolls into the next hour, and the next day if needed.
        Return TruncTime(time.AddMinutes(-1 * time.Minute + RoundedMinutes))
    End Function


    ''' <summary>
    ''' Returns Nothing when there is no worktime or no stamped end. Like the from-time method, the
    ''' planned-end mode leaves model.UntilRoundingMode as it is.
    ''' </summary>
    Public Function GetRoundedUntilTime(ByVal model As Stampingmodel, ByVal worktime As Worktime) As Date?

        If worktime?.StampedEnd Is Nothing Then
            Return Nothing
        End If

        Select Case model.UntilRoundingMode
            Case EBisZeitenRunden.Abgestempelt
                Return worktime.StampedEnd
            Case EBisZeitenRunden.MitAufrundung
                ' Uses the same threshold rule as the start time, so whether the end moves up or
                ' down depends on the remainder compared with UntilRoundingOff.
                Return RoundTime(worktime.StampedEnd.Value, model.UntilRoundingIntervall.GetValueOrDefault, model.UntilRoundingOff.GetValueOrDefault)
            Case EBisZeitenRunden.MitAufrundungOrPlanbeginn
                If worktime.PlanEnd IsNot Nothing AndAlso worktime.PlanEnd.Value <> Date.MinValue Then
                    ' An end at or before the plan end is rounded and may not stay below it.
                    If worktime.StampedEnd > worktime.PlanEnd Then
                        Return worktime.PlanEnd
                    Else
                        Return RoundTime(worktime.StampedEnd.Value, model.UntilRoundingIntervall.GetValueOrDefault, model.UntilRoundingOff.GetValueOrDefault)
                    End If
                Else
                    ' As on the start side, a missing plan end is written back to the worktime as
                    ' Date.MinValue.
                    worktime.PlanEnd = Date.MinValue
                    Return RoundTime(worktime.StampedEnd.Value, model.UntilRoundingIntervall.GetValueOrDefault, model.UntilRoundingOff.GetValueOrDefault)
                End If
            Case Else
                Return worktime.StampedEnd
        End Select
    End Function

    Private Function TruncTime(ByVal DateTime As DateTime) As DateTime
        Return New DateTime(DateTime.Year, DateTime.Month, DateTime.Day, DateTime.Hour, DateTime.Minute, 0)
    End Function

    ''' <summary>
    ''' Picks one of the caller's precomputed break values by model.BreakConsideration; both stamped
    ''' modes return stamped, two modes take a maximum, and Keine or an unknown value gives 0.
    ''' </summary>
    Public Shared Function GetCalculatedBreakDuration(ByVal model As Stampingmodel, ByVal manual As Double, ByVal planned As Double, ByVal stamped As Double, ByVal worktimeDependent As Double) As Double
        Select Case model.BreakConsideration
            Case EPausenberücksichtigung.Keine
                Return 0
            Case EPausenberücksichtigung.Gerundet
                Return planned

            Case EPausenberücksichtigung.Abgestempelt
                Return stamped

            Case EPausenberücksichtigung.MaxVonGerundetZuAbgestempelt
                Return Math.Max(stamped, planned)

            Case EPausenberücksichtigung.Arbeitszeitabhängig
                Return worktimeDependent

            Case EPausenberücksichtigung.MaxVonAbgestempeltZuArbeitszeitabhängig
                Return Math.Max(stamped, worktimeDependent)

            Case EPausenberücksichtigung.Manuell
                Return manual

            Case EPausenberücksichtigung.AbgestempelteArbeitszeit
                Return stamped

            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Takes the highest tier whose threshold hours reaches and returns the larger of that tier's
    ''' fixed break and its percentage of hours, rounded to two decimals. With hours 9, a third
    ''' threshold of 9, a fixed 0.5 and 10 percent, the percent part is 0.9, so 0.9 is returned.
    ''' Hours below the first threshold give 0.
    ''' </summary>
    Public Shared Function CalculateWorkRelatedBreak(ByVal model As Stampingmodel, ByVal hours As Double) As Double
        Dim HoursSubtraction As Double = 0.0
        Dim BreakTotal As Double = 0.0

        ' A tier counts only if its threshold is above every lower tier's, so a higher tier whose
        ' threshold is not above them falls through to the next one down.
        If hours >= model.FourthWorktimeDuration AndAlso model.FourthWorktimeDuration > model.ThirdWorktimeDuration AndAlso model.FourthWorktimeDuration > model.SecondWorktimeDuration AndAlso model.FourthWorktimeDuration > model.FirstWorktimeDuration Then
            HoursSubtraction = Math.Max(model.FourthHourBreakSubtraction.GetValueOrDefault, Math.Round(model.FourthPercentBreakSubtraction.GetValueOrDefault * hours / 100, 2, MidpointRounding.AwayFromZero))
            ' The maximum with the starting 0 keeps a negative result from being returned.
            BreakTotal = Math.Max(BreakTotal, HoursSubtraction)
        ElseIf hours >= model.ThirdWorktimeDuration AndAlso model.ThirdWorktimeDuration > model.SecondWorktimeDuration AndAlso model.ThirdWorktimeDuration > model.FirstWorktimeDuration Then
            HoursSubtraction = Math.Max(model.ThirdHourBreakSubtraction.GetValueOrDefault, Math.Round(model.ThirdPercentBreakSubtraction.GetValueOrDefault * hours / 100, 2, MidpointRounding.AwayFromZero))
            BreakTotal = Math.Max(BreakTotal, HoursSubtraction)
        ElseIf hours >= model.SecondWorktimeDuration AndAlso model.SecondWorktimeDuration > model.FirstWorktimeDuration Then
            HoursSubtraction = Math.Max(model.SecondHourBreakSubtraction.GetValueOrDefault, Math.Round(model.SecondPercentBreakSubtraction.GetValueOrDefault * hours / 100, 2, MidpointRounding.AwayFromZero))
            BreakTotal = Math.Max(BreakTotal, HoursSubtraction)
        ElseIf hours >= model.FirstWorktimeDuration Then
            HoursSubtraction = Math.Max(model.FirstHourBreakSubtraction.GetValueOrDefault, Math.Round(model.FirstPercentBreakSubtraction.GetValueOrDefault * hours / 100, 2, MidpointRounding.AwayFromZero))
            BreakTotal = Math.Max(BreakTotal, HoursSubtraction)
        End If

        Return Math.Round(BreakTotal, 2, MidpointRounding.AwayFromZero)
    End Function
End Class
End Namespace
