Namespace Exports
    Partial Public Class AbsencesDataProvider

        ''' <summary>
        ''' The absences that start between StartDate and EndDate (both days included), deleted
        ''' ones (Storniert) left out, ordered by day and employment. Days are the reason's
        ''' Fehltag; hours run from the start to the end time.
        ''' </summary>
        Private Function GetExportAbsences() As List(Of Absences.Absence)
            Dim firstDay = StartDate.Date
            Dim lastDay = EndDate.Date
            Using context = _contextFactory()
                Dim rows = (From absence In context.ADR_FehlzeitenSet
                            Join reason In context.FST_FehlgründeSet On absence.FehlgrundUID Equals reason.FehlgrundUID
                            Join employment In context.ADR_BeschäftigungenSet On absence.BeschäftigungUID Equals employment.BeschäftigungUID
                            Where absence.StartDatum >= firstDay AndAlso absence.StartDatum <= lastDay AndAlso absence.Status <> HumanResourcesEnums.FehlzeitenStatus.Storniert
                            Order By absence.StartDatum, employment.BeschäftigungId
                            Select absence.StartDatum, absence.StartZeit, absence.EndeDatum, absence.EndeZeit,
                                   employment.BeschäftigungId, reason.Kürzel, reason.Fehltag).ToList()
                Return rows.Select(Function(x) New Absences.Absence With {
                    .Day = x.StartDatum,
                    .EmployeeId = x.BeschäftigungId,
                    .ReasonShortName = x.Kürzel,
                    .AbsenceDays = x.Fehltag,
                    .AbsenceHours = Math.Max(0, (x.EndeDatum.Date.Add(x.EndeZeit) - x.StartDatum.Date.Add(x.StartZeit)).TotalHours)
                }).ToList()
            End Using
        End Function

    End Class
End Namespace
