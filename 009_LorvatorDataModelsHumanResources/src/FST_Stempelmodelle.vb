' Holds one stamping model's settings and applies them to clock-in, clock-out and pause times, and
' to the pause length deducted from a shift. The start-time, end-time and pause-boundary rounding
' methods each read their own mode, interval and round-down threshold, then share one minute
' formula followed by TruncTime. BerechnePausendauer picks the pause source named by
' Pausenberücksichtigung and hands the tiered case to BerechneArbeitsabhaengigePause. The methods
' only read properties and change no state, so they can be called in any order on a populated
' instance.
Imports Lorvator.DataModels.Confidential
Imports Lorvator.DataModels.Common
Imports Lorvator.DataModels.Chef
Imports Lorvator.DataModels.Management
Imports Lorvator.DataModels.Cashier

''' <summary>
'''  Entitäten---------------------------------------------------------
''' </summary>
Public Class FST_Stempelmodelle
    ''' <summary>
    ''' Starting with an empty HashSet means the navigation collection is not Nothing after
    ''' construction, so callers can add employments without a null check.
    ''' </summary>
    Public Sub New()
        Me.ADR_Beschäftigungen = New HashSet(Of ADR_Beschäftigungen)()
    End Sub

    ''' <summary>
    ''' Each mode returns one of the supplied values or a derived one, and a null
    ''' Pausenberücksichtigung is read as 0. Stunden is used only by the two tiered modes, and the
    ''' unrounded StempelPause only by the last named mode.
    ''' </summary>
    Public Function BerechnePausendauer(StempelPause As Double, GerundetStempelPause As Double, PlanPause As Double, ManuellePause As Double, Stunden As Double) As Double
        Select Case CType(Pausenberücksichtigung.GetValueOrDefault, HumanResourcesEnums.EPausenberücksichtigung)
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungUngültig
                Return 0
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungPlanPause
                Return PlanPause
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungGestempelt
                Return GerundetStempelPause
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungGestempeltOderPlan
                ' The larger of the rounded stamped pause and the planned pause wins, e.g. 0.5
                ' stamped against 0.75 planned gives 0.75.
                Return Math.Max(GerundetStempelPause, PlanPause)
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungArbeitsabhängigePausenstaffel
                Return BerechneArbeitsabhaengigePause(Stunden)
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungGestempeltOderArbeitsabhängigePausenstaffel
                Return Math.Max(GerundetStempelPause, BerechneArbeitsabhaengigePause(Stunden))
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungManuell
                Return ManuellePause
            Case HumanResourcesEnums.EPausenberücksichtigung.EnumPausenberücksichtigungGestempelteZeiten
                Return StempelPause
            Case Else
                ' Any setting value outside the listed members yields 24 rather than one of the
                ' inputs.
                Return 24
        End Select
    End Function
    '' <summary>
    '' Berechnet die Pausendauer entsprechend der Arbeitszeitdauer für arbeitsabhängige Pausenstaffeln
    '' </summary>
    Public Function BerechneArbeitsabhaengigePause(Stunden As Double) As Double
        ' Tiers are checked from 4 down to 1, and only the first matching tier is evaluated. Its
        ' deduction is the larger of a fixed hour amount and a percentage of Stunden. If no tier
        ' matches, the result is 0.
        Dim blnInsertIntoFST_Stempelbuchungen As Double = 0
        Dim dblabzuziehendeDauerInHours As Double = 0
        Dim ArbeitsDauerSelection As Double = Stunden

        ' The thresholds are Double?, so a comparison against an unset threshold yields Nothing,
        ' which If treats as False. Tier 4 therefore applies only when all four thresholds are set
        ' and threshold 4 exceeds the other three, and tiers 3 and 2 need their lower thresholds
        ' set and smaller in the same way.
        If ArbeitsDauerSelection >= AbArbeitsdauer4 AndAlso AbArbeitsdauer4 > AbArbeitsdauer3 AndAlso AbArbeitsdauer4 > AbArbeitsdauer2 AndAlso AbArbeitsdauer4 > AbArbeitsdauer1 Then
            ' Example: Stunden 10 with StundenPauseAbziehen4 0.5 and ProzentPauseAbziehen4 6 gives
            ' Round(6 * 10 / 100, 2) = 0.6, and Max(0.5, 0.6) = 0.6. An unset amount or percent
            ' counts as 0.
            blnInsertIntoFST_Stempelbuchungen = Math.Max(StundenPauseAbziehen4.GetValueOrDefault, Math.Round(ProzentPauseAbziehen4.GetValueOrDefault * Stunden / 100, 2, MidpointRounding.AwayFromZero))

            ' Taking the maximum against the initial 0 keeps a negative configured deduction from
            ' producing a negative pause.
            dblabzuziehendeDauerInHours = Math.Max(dblabzuziehendeDauerInHours, blnInsertIntoFST_Stempelbuchungen)
        ElseIf ArbeitsDauerSelection >= AbArbeitsdauer3 AndAlso AbArbeitsdauer3 > AbArbeitsdauer2 AndAlso AbArbeitsdauer3 > AbArbeitsdauer1 Then
            blnInsertIntoFST_Stempelbuchungen = Math.Max(StundenPauseAbziehen3.GetValueOrDefault, Math.Round(ProzentPauseAbziehen3.GetValueOrDefault * Stunden / 100, 2, MidpointRounding.AwayFromZero))

            dblabzuziehendeDauerInHours = Math.Max(dblabzuziehendeDauerInHours, blnInsertIntoFST_Stempelbuchungen)
        ElseIf ArbeitsDauerSelection >= AbArbeitsdauer2 AndAlso AbArbeitsdauer2 > AbArbeitsdauer1 Then
            blnInsertIntoFST_Stempelbuchungen = Math.Max(StundenPauseAbziehen2.GetValueOrDefault, Math.Round(ProzentPauseAbziehen2.GetValueOrDefault * Stunden / 100, 2, MidpointRounding.AwayFromZero))

            dblabzuziehendeDauerInHours = Math.Max(dblabzuziehendeDauerInHours, blnInsertIntoFST_Stempelbuchungen)
        ElseIf ArbeitsDauerSelection >= AbArbeitsdauer1 Then
            ' Tier 1 only needs Stunden to reach its own threshold, so it also catches every case
            ' the higher tiers rejected because their thresholds were unset or out of order.
            blnInsertIntoFST_Stempelbuchungen = Math.Max(StundenPauseAbziehen1.GetValueOrDefault, Math.Round(ProzentPauseAbziehen1.GetValueOrDefault * Stunden / 100, 2, MidpointRounding.AwayFromZero))

            dblabzuziehendeDauerInHours = Math.Max(dblabzuziehendeDauerInHours, blnInsertIntoFST_Stempelbuchungen)
        End If

        ' When no threshold is reached or none is set, the value is still 0 here.
        Return Math.Round(dblabzuziehendeDauerInHours, 2, MidpointRounding.AwayFromZero)

    End Function
    ''' <summary>
    ''' Berechnet Minuten entsprechend FST_Stempelmodelle.VonZeitenRunden, 
    '''  entsprechend der Intervalle und Rundung des Stempelmodells
    ''' </summary>
    ''' <param name="Von">Die zu rundende Von-Zeit</param>
    ''' <param name="PlanVon">Geplante Von-Zeit oder DateTime.MinValue</param>
    Public Function BerechneGerundeteVonZeit(ByVal Von As DateTime, PlanVon As DateTime) As DateTime
        ' Null mode, interval or threshold settings are passed on as 0. A zero interval or
        ' threshold disables minute rounding, but seconds are still truncated.
        Return VonZeitRunden(Von, CType(VonZeitenRunden.GetValueOrDefault, HumanResourcesEnums.EVonZeitenRunden), PlanVon, VonZeitenRundenIntervall.GetValueOrDefault, VonZeitenAbrundenBis.GetValueOrDefault)
    End Function
    ''' <summary>
    ''' Wenn <paramref name="PlanVon"/> Nothing ist, wird DateTime.MinValue verwendet
    ''' </summary>
    Public Function BerechneGerundeteVonZeit(ByVal Von As DateTime, ByVal PlanVon As DateTime?) As DateTime
        ' Nothing is turned into DateTime.MinValue, which VonZeitRunden treats as having no
        ' planned start.
        Return BerechneGerundeteVonZeit(Von, If(PlanVon IsNot Nothing, CType(PlanVon, DateTime), DateTime.MinValue))
    End Function
    ''' <summary>
    ''' Sollte nur eigentlich durch Modelfunktionsaufruf aufgerufen werden
    ''' </summary>
    ''' <param name="Von">Die zu rundende Von-Zeit</param>
    ''' <param name="modus">Wenn 2 ist dann wird runden auf geplante Zeiten angewendet</param>
    ''' <param name="PlanVon">Wird bei modus 2 ausgewertet. Wenn keine geplante Zeit vorhanden ist, DateTime.MinValue</param>
    Private Function VonZeitRunden(Von As DateTime, modus As HumanResourcesEnums.EVonZeitenRunden, PlanVon As DateTime, VonZeitRundenIntervall As Integer, VonZeitenAbrundenBis As Integer) As DateTime
        ' Nie and unknown modes return Von untouched, including seconds. The other modes end in
        ' TruncTime unless they return the planned time itself.
        Select Case modus
            Case HumanResourcesEnums.EVonZeitenRunden.EnumVonZeitenRundenNie
                Return Von
            Case HumanResourcesEnums.EVonZeitenRunden.EnumVonZeitenRundenAufIntervall
                Dim Minute As Integer
                If (VonZeitRundenIntervall <> 0) And (VonZeitenAbrundenBis <> 0) Then
                    ' Let r be the minute's remainder within the interval. The minute is rounded
                    ' down to the interval when r is below VonZeitenAbrundenBis, otherwise up.
                    ' Example with interval 15 and threshold 8: minute 37 gives r 7 and becomes
                    ' 30, while minute 38 gives r 8 and becomes 45.
                    Minute = ((Von.Minute \ VonZeitRundenIntervall + Math.Sign(((Von.Minute - ((Von.Minute \ VonZeitRundenIntervall) * VonZeitRundenIntervall)) \ VonZeitenAbrundenBis))) * VonZeitRundenIntervall)
                Else
                    Minute = Von.Minute
                End If
                ' The rounded minute can reach 60. For example, 7:53 with interval 15 and
                ' threshold 8 adds 7 minutes, and AddMinutes carries the result into 8:00, across
                ' midnight if needed.
                Return TruncTime(Von.AddMinutes(-1 * Von.Minute + Minute))
            Case HumanResourcesEnums.EVonZeitenRunden.EnumVonZeitenRundenAufgeplanteZeiten
                ' In planned mode a stamp earlier than the planned start is moved to the planned
                ' start, which is returned without truncation.
                If (PlanVon <> DateTime.MinValue) Then
                    If (Von < PlanVon) Then
                        Return PlanVon
                    Else
                        ' The planned time is irrelevant in interval mode, so MinValue is passed
                        ' and the recursion ends after one step.
                        Return VonZeitRunden(Von, HumanResourcesEnums.EVonZeitenRunden.EnumVonZeitenRundenAufIntervall, DateTime.MinValue, VonZeitRundenIntervall, VonZeitenAbrundenBis)
                    End If
                Else
                    Return VonZeitRunden(Von, HumanResourcesEnums.EVonZeitenRunden.EnumVonZeitenRundenAufIntervall, DateTime.MinValue, VonZeitRundenIntervall, VonZeitenAbrundenBis)
                End If
            Case Else
                ' Values not matching any member leave the time unchanged.
                Return Von
        End Select
    End Function
    ''' <summary>
    ''' Berechnet Minuten entsprechend FST_Stempelmodelle.BisZeitenRunden
    ''' entsprechend der Intervalle und Rundung des Stempelmodells
    ''' </summary>
    ''' <param name="Bis">Kann Nothing sein. Nothing wird als return zurück gegeben</param>
    ''' <param name="PlanBis">Geplante Bis-Zeit</param>
    Public Function BerechneGerundeteBisZeit(ByVal Bis As DateTime?, PlanBis As DateTime?) As DateTime?
        ' Null mode, interval and threshold settings become 0. A Nothing end time passes through
        ' unchanged.
        Return BisZeitRunden(Bis, CType(BisZeitenRunden.GetValueOrDefault, HumanResourcesEnums.EBisZeitenRunden), PlanBis, BisZeitenRundenIntervall.GetValueOrDefault, BisZeitenAbrundenBis.GetValueOrDefault)
    End Function
    ''' <summary>
    ''' Sollte nur eigentlich durch Modelfunktionsaufruf aufgerufen werden
    ''' </summary>
    ''' <param name="Bis">Kann Nothing sein. Nothing wird als return zurück gegeben</param>
    ''' <param name="ZeitenRunden">Wenn 2 ist dann wird runden auf geplante Zeiten angewendet</param>
    ''' <param name="PlanBis">wird nur bei Zeitenrunden = 2 ausgewertet</param>
    Private Function BisZeitRunden(Bis As DateTime?, ZeitenRunden As HumanResourcesEnums.EBisZeitenRunden, PlanBis As DateTime?, BisZeitenRundenIntervall As Integer, BisZeitenAbrundenBis As Integer) As DateTime?
        ' A missing end time skips all rounding and is returned as Nothing.
        If (Bis IsNot Nothing) Then
            Select Case ZeitenRunden
                Case HumanResourcesEnums.EBisZeitenRunden.EnumBisZeitenRundenNie
                    Return Bis
                Case HumanResourcesEnums.EBisZeitenRunden.EnumBisZeitenRundenAufIntervall
                    Dim Minute As Integer
                    If (BisZeitenRundenIntervall <> 0) And (BisZeitenAbrundenBis <> 0) Then
                        ' Same round-down/round-up rule as for start times. Example with interval
                        ' 10 and threshold 5: minute 44 becomes 40 and minute 45 becomes 50.
                        Minute = ((Bis.Value.Minute \ BisZeitenRundenIntervall + Math.Sign(((Bis.Value.Minute - ((Bis.Value.Minute \ BisZeitenRundenIntervall) * BisZeitenRundenIntervall)) \ BisZeitenAbrundenBis))) * BisZeitenRundenIntervall)
                    Else
                        Minute = Bis.Value.Minute
                    End If
                    Return TruncTime(Bis.Value.AddMinutes(-1 * Bis.Value.Minute + Minute))
                Case HumanResourcesEnums.EBisZeitenRunden.EnumBisZeitenRundenAufgeplanteZeiten
                    If PlanBis IsNot Nothing AndAlso CType(PlanBis, DateTime) <> DateTime.MinValue Then
                        ' In planned mode a stamp later than the planned end is capped to the
                        ' planned end. Earlier stamps are rounded on the interval.
                        If Bis > PlanBis Then
                            Return PlanBis
                        Else
                            Return BisZeitRunden(Bis, HumanResourcesEnums.EBisZeitenRunden.EnumBisZeitenRundenAufIntervall, DateTime.MinValue, BisZeitenRundenIntervall, BisZeitenAbrundenBis)
                        End If
                    Else
                        Return BisZeitRunden(Bis, HumanResourcesEnums.EBisZeitenRunden.EnumBisZeitenRundenAufIntervall, DateTime.MinValue, BisZeitenRundenIntervall, BisZeitenAbrundenBis)
                    End If
            End Select
        End If
        ' Reached for a Nothing end time or for a mode value matching none of the cases, and in
        ' both cases the input is returned as it was.
        Return Bis
    End Function
    ''' <summary>
    ''' Berechnung aufgrund von FST_Stempelmodelle.VonPausenRunden, entsprechend der Intervalle und Rundung des Stempelmodells
    ''' </summary>
    ''' <param name="Von">Beginn der Pause</param>
    Public Function VonPauseRunden(ByVal Von As DateTime) As DateTime
        ' An unset pause-start mode means no rounding and no seconds truncation. Mode values other
        ' than the two handled also fall through unchanged.
        If VonPausenRunden Is Nothing Then Return Von
        Select Case CType(VonPausenRunden, HumanResourcesEnums.EPausenRunden)
            Case HumanResourcesEnums.EPausenRunden.EnumPausenRundenNie
                Return Von
            Case HumanResourcesEnums.EPausenRunden.EnumPausenRundenAufIntervall
                Dim Minute As Integer
                If (VonPausenRundenIntervall.GetValueOrDefault <> 0) And (VonPausenAbrundenBis.GetValueOrDefault <> 0) Then
                    ' Uses the same minute rule with the pause-start settings, where unset values
                    ' count as 0 and disable minute rounding. Example with interval 5 and
                    ' threshold 3: minute 12 becomes 10 and minute 13 becomes 15.
                    Minute = ((Von.Minute \ VonPausenRundenIntervall.GetValueOrDefault + Math.Sign(((Von.Minute - ((Von.Minute \ VonPausenRundenIntervall.GetValueOrDefault) * VonPausenRundenIntervall.GetValueOrDefault)) \ VonPausenAbrundenBis.GetValueOrDefault))) * VonPausenRundenIntervall.GetValueOrDefault)
                Else
                    Minute = Von.Minute
                End If
                Return TruncTime(Von.AddMinutes(-1 * Von.Minute + Minute))
        End Select
        Return Von
    End Function
    ''' <summary>
    ''' Berechnung aufgrund von FST_Stempelmodelle.BisPausenRunden, entsprechend der Intervalle und Rundung des Stempelmodells
    ''' </summary>
    ''' <param name="Bis">Ende der Pause</param>
    Public Function BisPauseRunden(ByVal Bis As DateTime) As DateTime
        ' An unset pause-end mode returns the time unchanged, and unhandled mode values fall
        ' through to the final return.
        If BisPausenRunden Is Nothing Then Return Bis
        Select Case CType(BisPausenRunden, HumanResourcesEnums.EPausenRunden)
            Case HumanResourcesEnums.EPausenRunden.EnumPausenRundenNie
                Return Bis
            Case HumanResourcesEnums.EPausenRunden.EnumPausenRundenAufIntervall
                Dim Minute As Integer
                If (BisPausenRundenIntervall.GetValueOrDefault <> 0) AndAlso (BisPausenAbrundenBis.GetValueOrDefault <> 0) Then
                    ' Same minute rule with the pause-end settings. A result of 60 rolls into the
                    ' next hour through AddMinutes.
                    Minute = ((Bis.Minute \ BisPausenRundenIntervall.GetValueOrDefault + Math.Sign(((Bis.Minute - ((Bis.Minute \ BisPausenRundenIntervall.GetValueOrDefault) * BisPausenRundenIntervall.GetValueOrDefault)) \ BisPausenAbrundenBis.GetValueOrDefault))) * BisPausenRundenIntervall.GetValueOrDefault)
                Else
                    Minute = Bis.Minute
                End If
                Return TruncTime(Bis.AddMinutes(-1 * Bis.Minute + Minute))
        End Select
        Return Bis
    End Function
    ''' <summary>
    ''' removes all seconds and milliseconds from a DateTime object
    ''' </summary>
    ''' <param name="DateTime">Der zu kürzende Zeitpunkt</param>
    Private Function TruncTime(ByVal DateTime As DateTime) As DateTime
        ' Rebuilding from the components drops both seconds and milliseconds, and the new value
        ' has DateTimeKind.Unspecified whatever the input's Kind was.
        Return New DateTime(DateTime.Year, DateTime.Month, DateTime.Day, DateTime.Hour, DateTime.Minute, 0)
    End Function

    Public Property StempelmodellUID As Guid
    Public Property StempelmodellID As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    ''' <summary>
    ''' Stores an EVonZeitenRunden value as an integer. BerechneGerundeteVonZeit reads null as 0.
    ''' </summary>
    Public Property VonZeitenRunden As Integer?
    ''' <summary>
    ''' This interval and the following round-down threshold are in minutes. When either is 0 or
    ''' null, start-time minutes are left as stamped.
    ''' </summary>
    Public Property VonZeitenRundenIntervall As Integer?
    Public Property VonZeitenAbrundenBis As Integer?
    Public Property BisZeitenRunden As Integer?
    Public Property BisZeitenRundenIntervall As Integer?
    Public Property BisZeitenAbrundenBis As Integer?
    ''' <summary>
    ''' Stores an EPausenberücksichtigung value that selects the branch in BerechnePausendauer,
    ''' where null is read as 0.
    ''' </summary>
    Public Property Pausenberücksichtigung As Integer?
    Public Property Mindestpausendauer As Integer
    ''' <summary>
    ''' Stores an EPausenRunden value. Null disables pause-start rounding entirely, including
    ''' seconds truncation.
    ''' </summary>
    Public Property VonPausenRunden As Integer?
    Public Property VonPausenRundenIntervall As Integer?
    Public Property VonPausenAbrundenBis As Integer?
    Public Property BisPausenRunden As Integer?
    Public Property BisPausenRundenIntervall As Integer?
    Public Property BisPausenAbrundenBis As Integer?
    ''' <summary>
    ''' Each tier has a threshold in hours compared with Stunden, a fixed hour deduction and an
    ''' integer percentage of Stunden. The larger of the two deductions applies once the tier is
    ''' reached.
    ''' </summary>
    Public Property AbArbeitsdauer1 As Double?
    Public Property StundenPauseAbziehen1 As Double?
    Public Property ProzentPauseAbziehen1 As Integer?
    Public Property AbArbeitsdauer2 As Double?
    Public Property StundenPauseAbziehen2 As Double?
    Public Property ProzentPauseAbziehen2 As Integer?
    Public Property AbArbeitsdauer3 As Double?
    Public Property StundenPauseAbziehen3 As Double?
    Public Property ProzentPauseAbziehen3 As Integer?
    Public Property AbArbeitsdauer4 As Double?
    Public Property StundenPauseAbziehen4 As Double?
    Public Property ProzentPauseAbziehen4 As Integer?
    Public Property ArbeitsplatzTätigkeitsbestimmung As Integer?
    Public Property Storno As Boolean
    Public Property StempelstatusStandard As Integer
    Public Property KlärenStatusErmitteln As Boolean
    Public Property StempelstatusKlären As Integer
    Public Property KlärenWenigerAlsXStunden As Double
    Public Property KlärenWenigerAlsXStundenText As String
    Public Property KlärenMehrAlsXStunden As Double
    Public Property KlärenMehrAlsXStundenText As String
    Public Property KlärenXStundenFrüher As Double
    Public Property KlärenXStundenFrüherText As String
    Public Property KlärenXStundenLänger As Double
    Public Property KlärenXStundenLängerText As String

    ''' <summary>
    ''' Filled with an empty HashSet by the constructor.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen)
End Class
