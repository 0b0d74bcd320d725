Imports Lorvator.DataModels.HumanResources

Namespace Exports
    Partial Public Class ExportTimesDataProvider

        ''' <summary>
        ''' The worktimes booked between StartDate and EndDate (both days included), corrections and
        ''' cancelled times left out, ordered by day, employment and start. Business, department and
        ''' cost centre are those of the workplace; hours are the rounded ones.
        ''' </summary>
        Private Function GetExportTimes() As List(Of Times.Time)
            Dim firstDay = StartDate.Date
            ' The upper bound is the day after EndDate and is compared with <. Bookings at any
            ' time of day on EndDate are therefore included. For an EndDate of day D at 14:00, the
            ' range runs up to midnight at the start of D+1.
            Dim lastDay = EndDate.Date.AddDays(1)
            ' ToList runs inside the Using, so the query executes before the context is disposed.
            ' A deferred query would otherwise run against a disposed context.
            Using context = _contextFactory()
                ' Rows are ordered by booking day, then employment id, then stamp-in time. The
                ' casts to nullable types let a time with no activity, workplace, business,
                ' department or cost centre come through with Nothing in those fields.
                Return (From t In context.ADR_ZeitenSet.WithoutCorrections()
                        Where t.Buchungsdatum >= firstDay AndAlso t.Buchungsdatum < lastDay AndAlso Not t.Storno
                        Order By t.Buchungsdatum, t.ADR_Beschäftigungen.BeschäftigungId, t.ErfasstVon
                        Select New Times.Time With {
                            .Day = t.Buchungsdatum,
                            .StampIn = t.ErfasstVon,
                            .StampOut = t.ErfasstBis,
                            .HoursBrutto = t.GerundetStd,
                            .Break = t.Pausendauer,
                            .EmployeeId = t.ADR_Beschäftigungen.BeschäftigungId,
                            .EmployeeIdDatev = t.ADR_Beschäftigungen.ExportIdDatev,
                            .EmployeeIdOthers = t.ADR_Beschäftigungen.ExportIdLohnManagerBeschäftigung,
                            .EmployeeFirstName = t.ADR_Beschäftigungen.ADR.Vorname,
                            .EmployeeLastName = t.ADR_Beschäftigungen.ADR.Name,
                            .EmployeeNickname = t.ADR_Beschäftigungen.ADR.Rufname,
                            .ActivityId = CType(t.FST_Tätigkeiten.TätigkeitId, Integer?),
                            .ActivityName = t.FST_Tätigkeiten.Bezeichnung,
                            .WorkplaceId = CType(t.FST_Arbeitsplätze.ArbeitsplatzId, Integer?),
                            .WorkplaceName = t.FST_Arbeitsplätze.Bezeichnung,
                            .BusinessId = CType(t.FST_Arbeitsplätze.BetriebUID, Guid?),
                            .BusinessName = t.FST_Arbeitsplätze.FST_Betriebe.Bezeichnung,
                            .DepartmentId = CType(t.FST_Arbeitsplätze.FST_Abteilungen.AbteilungId, Integer?),
                            .DepartmentName = t.FST_Arbeitsplätze.FST_Abteilungen.Bezeichnung,
                            .CostCenterId = CType(t.FST_Arbeitsplätze.FST_Kostenstellen.KostenstelleId, Integer?),
                            .CostCenterName = t.FST_Arbeitsplätze.FST_Kostenstellen.Bezeichnung
                        }).ToList()
            End Using
        End Function

    End Class
End Namespace
