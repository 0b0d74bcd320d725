' Builds a vacation summary for one employment, covering either a whole calendar year or a date
' range inside one year. Both public entry points check their input, open a read-only context from
' the factory and pass it to the private overload. That overload reads the yearly contract record
' and sums approved vacation and sick absences for the range. It then prorates the yearly
' entitlement by the range's share of the year and rounds it to half days.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Employees
Imports ViewModels.Employees.Commands

Namespace Employees
Public Class GetEmployeeVacationSummaryCommand
    Implements IGetEmployeeVacationSummaryCommand

    ''' <summary>
    ''' Invoked once per public call, so each summary runs on its own context, which the Using block
    ''' disposes.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Sub New(contextFactory As Func(Of Entities))
        MyBase.New()

        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        _contextFactory = contextFactory
    End Sub

#Region "Public"

    Function GetYearVacationSummary(employmentId As Guid, year As Integer) As VacationSummary Implements IGetEmployeeVacationSummaryCommand.GetYearVacationSummary

        Dim MinYear As Integer = 1900
        Dim MaxYear As Integer = 2099

        ' The year becomes the first and last day of a Date, so only years within these bounds are
        ' accepted.
        If (year < MinYear OrElse year > MaxYear) Then
            Throw New ArgumentException($"The given Year: {year} is invalid.")
        End If

        Dim FromDate As New Date(year, 1, 1)
        Dim UntilDate As New Date(year, 12, 31)

        Using context As Entities = _contextFactory.Invoke.SetAsReadOnly
            Return GetPeriodVacationSummary(context, employmentId, FromDate, UntilDate)
        End Using

    End Function

    Function GetPeriodVacationSummary(employmentId As Guid, from As Date, until As Date) As VacationSummary Implements IGetEmployeeVacationSummaryCommand.GetPeriodVacationSummary

        ' The contract lookup and the year length both come from from.Year, so a range crossing a
        ' year boundary would use the wrong year's data.
        If (from.Year <> until.Year) Then
            Throw New ArgumentException("The timespan must be within the same year.")
        End If

        Using context As Entities = _contextFactory.Invoke.SetAsReadOnly
            Return GetPeriodVacationSummary(context, employmentId, from, until)
        End Using

    End Function

#End Region

#Region "Private"

    Private Function GetPeriodVacationSummary(context As Entities, employmentId As Guid, from As Date, until As Date) As VacationSummary

        ' Both counts are inclusive of their end days, so a full year gives 365 or 366 and a
        ' single day gives 1.
        Dim yearDayCount As Integer = DateDiff(DateInterval.Day, New Date(from.Year, 1, 1), New Date(from.Year, 12, 31)) + 1
        Dim periodeDayCount As Integer = DateDiff(DateInterval.Day, from, until) + 1

        ' Each tuple field falls back to 0 when the year has no contract record.
        Dim employmentContractVacationData As (vacationDays As Double, vacationExpired As Double, previousYearRest As Double) = GetEmploymentContractVacationData(context, employmentId, from.Year)
        Dim employmentTakenVacationDays As Double = GetEmploymentTakenAbsenceDays(context, employmentId, from, until, FehlgrundTyp.Urlaub)
        Dim employmentTakenAbsenceDaysByDisease As Double = GetEmploymentTakenAbsenceDays(context, employmentId, from, until, FehlgrundTyp.Krankheit)

        ' Example: 30 contract days, 1 Jan to 31 Mar of a non-leap year gives 30 / 365 * 90 =
        ' 7.397, which rounds to 7.5.
        Dim VacationDays As Double = GetRoundedNumber(employmentContractVacationData.vacationDays / yearDayCount * periodeDayCount)

        Return New VacationSummary With {
            .Days = VacationDays,
            .DiseaseDays = employmentTakenAbsenceDaysByDisease,
            .Expired = employmentContractVacationData.vacationExpired,
            .RestPreviousYear = employmentContractVacationData.previousYearRest,
            .TakenDays = employmentTakenVacationDays
        }

    End Function

    Private Function GetEmploymentContractVacationData(context As Entities, employmentId As Guid, year As Integer) As (vacationDays As Double, vacationExpired As Double, previousYearRest As Double)

        ' FirstOrDefault takes one matching row with no ordering, or Nothing when the employment
        ' has no data for that year.
        Dim employmentContractVacationData = (
            From x In context.ADR_BeschäftigungsjahresdatenSet
            Where x.BeschäftigungUID = employmentId AndAlso
                  x.Jahr = year
            Select x.AnzahlUrlaubstage,
                   x.Verfallen,
                   x.Resturlaub).FirstOrDefault

        ' The null-conditional access turns a missing row into Nothing, and If then substitutes 0.
        Dim vacationDays As Double = If(employmentContractVacationData?.AnzahlUrlaubstage, 0)
        Dim vacationExpired As Double = If(employmentContractVacationData?.Verfallen, 0)
        Dim previousYearRest As Double = If(employmentContractVacationData?.Resturlaub, 0)

        Return (vacationDays, vacationExpired, previousYearRest)

    End Function

    Private Function GetEmploymentTakenAbsenceDays(context As Entities, employmentId As Guid, from As Date, until As Date, absenceTyp As FehlgrundTyp) As Double

        ' Absences match by start date only, so one that starts before from is not counted even if
        ' it runs into the period. Only approved absences count.
        Dim absences = (
            From absence In context.ADR_FehlzeitenSet
            Join absenceReason In context.FST_FehlgründeSet
                On absence.FehlgrundUID Equals absenceReason.FehlgrundUID
            Where absence.StartDatum >= from AndAlso
                  absence.StartDatum <= until AndAlso
                  absence.BeschäftigungUID = employmentId AndAlso
                  absenceReason.Typ = absenceTyp AndAlso
                  absence.Status = FehlzeitenStatus.Genehmigt
            Select Fehltag = absenceReason.Fehltag,
                   Zeitkontofaktor = absenceReason.Zeitkontofaktor
            ).AsEnumerable

        ' AsEnumerable makes the sum run in memory. Each absence adds its reason's Fehltag
        ' multiplied by its Zeitkontofaktor, and an empty result gives 0.
        Return absences.Sum(Function(s) s.Fehltag * s.Zeitkontofaktor)

    End Function

    ''' <summary>
    ''' The fraction is rounded to the nearest half. Below .25 it rounds down, from .25 up to below
    ''' .75 it becomes .5, and from .75 it rounds up to the next whole number. For example, 7.2
    ''' becomes 7, 7.6 becomes 7.5, and 7.8 becomes 8.
    ''' </summary>
    Private Function GetRoundedNumber(number As Double) As Double

        Dim ganz As Double = Int(number)
        Dim dez As Double = number - ganz

        If dez < 0.25 Then
            ganz += 0
        ElseIf dez < 0.5 Then
            ganz += 0.5
        ElseIf dez < 0.75 Then
            ganz += 0.5
        Else
            ganz += 1
        End If

        Return ganz

    End Function

#End Region

End Class
End Namespace
