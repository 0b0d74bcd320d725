Imports HumanResourcesEnums

Namespace Settlements
    ''' <summary>
    ''' Abrechnungsmodell: welche Zeiten, Fehlzeiten, Leistungen oder Quellen es bewertet, an welchen
    ''' Tagen und in welchem Zeitfenster, und mit welchem Faktor.
    ''' </summary>
    Public Class SettlementModel

#Region "Properties"
        Public Property SettlementModelUID As Guid
        Public Property SettlementModelID As Integer
        Public Property NameLong As String
        Public Property NameShort As String
        Public Property Color As Integer
        Public Property SortId As Integer
        Public Property Storno As Boolean
        Public Property DisplayGroup As String
        Public Property DisplaySort As Integer?

        Public Property SourceType As AbrechnungsmodellDatenquellen
        Public Property SourceFrom As Integer
        Public Property SourceUntil As Integer
        Public Property ValueType As AbrechnungsmodellWerteTypen
        Public Property Valuefactor As Single
        Public Property FactorSource As AbrechnungsmodellFaktorquellen
        Public Property NegateValues As WerteUmkehren
        Public Property DependencyPrio As Integer
        Public Property SurchargeGroupId As Guid?
        Public Property OvertimeComparison As MehrarbeitsVergleiche
        Public Property CostcenterSelection As Kostenstellenquellen
        Public Property CostUnitSelection As Kostenträgerquellen
        Public Property WageTypKey As Integer
        Public Property WageTypName As String

        Public Property MoneyAccountId As Guid?
        Public Property AccountCategoryId As Guid?
        Public Property AccountGroupId As Guid?
        Public Property UseAccountsFilter As Boolean

        ''' <summary>
        ''' Wochentage, an denen das Modell gilt.
        ''' </summary>
        Public Property Mo As Boolean
        Public Property Tu As Boolean
        Public Property We As Boolean
        Public Property Th As Boolean
        Public Property Fr As Boolean
        Public Property Sa As Boolean
        Public Property Su As Boolean
        ''' <summary>
        ''' Gilt an Feiertagen des Kalenders 1 bzw. 2, unabhängig vom Wochentag.
        ''' </summary>
        Public Property FT1 As Boolean
        Public Property FT2 As Boolean
        ''' <summary>
        ''' Gilt am Tag vor einem Feiertag des Kalenders 1 bzw. 2.
        ''' </summary>
        Public Property DayBeforeHolidays As Boolean
        Public Property DayBeforeSpecialHolidays As Boolean

        ''' <summary>
        ''' Zeitfenster eines Tages. Ein Ende vor dem Beginn, oder IsEndtimeOfFollowDay, legt das
        ''' Ende auf den Folgetag; Beginn gleich Ende ohne Folgetag ist der ganze Tag.
        ''' </summary>
        Public Property IntervalStart As TimeSpan
        Public Property IntervalEnd As TimeSpan
        Public Property IsEndtimeOfFollowDay As Boolean
        ''' <summary>
        ''' Ein Tagesfenster zählt nur, wenn die Zeit am Vortag begann, bzw. nicht, wenn sie am
        ''' Vortag begann.
        ''' </summary>
        Public Property OnlyIfStartedAtDayBefore As Boolean
        Public Property NotIfStartBefore As Boolean
        ''' <summary>
        ''' Mindestdauer in Stunden, die in den gültigen Zeitfenstern liegen muss.
        ''' </summary>
        Public Property MinimumdurationInTimespan As Single?

        ''' <summary>
        ''' Vergleiche von Beginn, Ende und Dauer (Stunden) der Zeit.
        ''' </summary>
        Public Property TimesStarted As TimeSpan
        Public Property TimesStartedOption As ZeitVergleichsOptionen
        Public Property TimesEnded As TimeSpan
        Public Property TimesEndedOption As ZeitVergleichsOptionen
        Public Property TimesDuration As Single
        Public Property TimesDurationOption As ZeitVergleichsOptionen

        Public Property ReduceByBreaktime As Boolean
        Public Property ReduceByIncludedOvertime As Boolean
        ''' <summary>
        ''' Schwellen der Summe; Nothing heißt ohne Grenze.
        ''' </summary>
        Public Property SummaryThresholdMinimum As Decimal?
        Public Property SummaryThresholdMaximum As Decimal?

        Public Property AbsenceTypes As List(Of Guid) = New List(Of Guid)
        Public Property BookingAccounts As List(Of Guid) = New List(Of Guid)
        Public Property PerformanceTypes As List(Of Guid) = New List(Of Guid)
        Public Property SettlementTypes As List(Of Guid) = New List(Of Guid)
        Public Property WageElementIds As List(Of Guid) = New List(Of Guid)
        Public Property ValidSourceModelIds As List(Of Guid) = New List(Of Guid)
        Public Property EndValueCalculations As List(Of EndValueCalculation) = New List(Of EndValueCalculation)
#End Region

#Region "Methods"
        ''' <summary>
        ''' Gehören beide Modelle zur selben Zuschlagsgruppe? Ohne Zuschlagsgruppe steht ein Modell
        ''' für sich.
        ''' </summary>
        Public Function IsSameDependencyGroup(other As SettlementModel) As Boolean
            Return other IsNot Nothing AndAlso SurchargeGroupId.HasValue AndAlso SurchargeGroupId.Equals(other.SurchargeGroupId)
        End Function

        ''' <summary>
        ''' Liegt der Wert innerhalb der Schwellen (beide Grenzen eingeschlossen)?
        ''' </summary>
        Public Function IsValueInThreshold(value As Decimal) As Boolean
            Return (Not SummaryThresholdMinimum.HasValue OrElse value >= SummaryThresholdMinimum.Value) AndAlso
                   (Not SummaryThresholdMaximum.HasValue OrElse value <= SummaryThresholdMaximum.Value)
        End Function

        ''' <summary>
        ''' Erfüllt die Zeit von start bis end die Vergleiche von Beginn, Ende und Dauer, und liegt
        ''' sie mit mindestens der Mindestdauer in den gültigen Zeitfenstern?
        ''' </summary>
        Public Function IsTimespanInModel(start As Date, [end] As Date, holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date)) As Boolean
            If Not Compare(start.TimeOfDay, TimesStarted, TimesStartedOption) OrElse
               Not Compare([end].TimeOfDay, TimesEnded, TimesEndedOption) OrElse
               Not Compare(([end] - start).TotalHours, TimesDuration, TimesDurationOption) Then Return False

            Dim ranges As IList(Of TimeRange) = GetValidTimeRanges(start, [end], holidays1, holidays2)
            If ranges.Count = 0 Then Return False
            Return Not MinimumdurationInTimespan.HasValue OrElse ranges.Sum(Function(r) r.Hours) >= MinimumdurationInTimespan.Value
        End Function

        ''' <summary>
        ''' Die Teile von start bis end, die in den Zeitfenstern der gültigen Tage liegen. Ein Fenster
        ''' gehört zu dem Tag, an dem es beginnt; so zählt ein Nachtfenster des Vortags mit.
        ''' </summary>
        Public Function GetValidTimeRanges(start As Date, [end] As Date, holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date)) As IList(Of TimeRange)
            Dim result As New List(Of TimeRange)
            If [end] <= start Then Return result
            Dim days1 As New HashSet(Of Date)(If(holidays1, Enumerable.Empty(Of Date)).Select(Function(d) d.Date))
            Dim days2 As New HashSet(Of Date)(If(holidays2, Enumerable.Empty(Of Date)).Select(Function(d) d.Date))

            Dim day As Date = start.Date.AddDays(-1)
            Do While day <= [end].Date
                If IsDayValid(day, days1, days2) AndAlso
                   Not (OnlyIfStartedAtDayBefore AndAlso start.Date >= day) AndAlso
                   Not (NotIfStartBefore AndAlso start.Date < day) Then

                    Dim windowStart As Date = day.Add(IntervalStart)
                    Dim windowEnd As Date = day.Add(IntervalEnd)
                    If IsEndtimeOfFollowDay OrElse windowEnd <= windowStart Then windowEnd = windowEnd.AddDays(1)

                    Dim rangeStart As Date = If(start > windowStart, start, windowStart)
                    Dim rangeEnd As Date = If([end] < windowEnd, [end], windowEnd)
                    If rangeEnd > rangeStart Then result.Add(New TimeRange(rangeStart, rangeEnd))
                End If
                day = day.AddDays(1)
            Loop
            Return result
        End Function

        Private Function IsDayValid(day As Date, holidays1 As HashSet(Of Date), holidays2 As HashSet(Of Date)) As Boolean
            If holidays1.Contains(day) Then Return FT1
            If holidays2.Contains(day) Then Return FT2
            If DayBeforeHolidays AndAlso holidays1.Contains(day.AddDays(1)) Then Return True
            If DayBeforeSpecialHolidays AndAlso holidays2.Contains(day.AddDays(1)) Then Return True
            Select Case day.DayOfWeek
                Case DayOfWeek.Monday : Return Mo
                Case DayOfWeek.Tuesday : Return Tu
                Case DayOfWeek.Wednesday : Return We
                Case DayOfWeek.Thursday : Return Th
                Case DayOfWeek.Friday : Return Fr
                Case DayOfWeek.Saturday : Return Sa
                Case Else : Return Su
            End Select
        End Function

        Private Shared Function Compare(value As Double, reference As Double, [option] As ZeitVergleichsOptionen) As Boolean
            Select Case [option]
                Case ZeitVergleichsOptionen.Kleiner : Return value < reference
                Case ZeitVergleichsOptionen.KleinerGleich : Return value <= reference
                Case ZeitVergleichsOptionen.IstGleich : Return value = reference
                Case ZeitVergleichsOptionen.GroesserGleich : Return value >= reference
                Case ZeitVergleichsOptionen.Groesser : Return value > reference
                Case Else : Return True
            End Select
        End Function

        Private Shared Function Compare(value As TimeSpan, reference As TimeSpan, [option] As ZeitVergleichsOptionen) As Boolean
            Return Compare(value.TotalMinutes, reference.TotalMinutes, [option])
        End Function
#End Region

    End Class
End Namespace
