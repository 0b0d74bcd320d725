Imports System.Data.Entity
Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports EmploymentModel = Models.EmployeesAdministration.Employment.Employment

Namespace EmployeesAdministration.Employment
    ''' <summary>
    ''' The employments of the employee administration (ADR_Beschäftigungen) with the names of the
    ''' employee, the settlement firm, cost center, employee group, stamp model, the default
    ''' business, department, workplace and activity, and of the boss, instructors and judges
    ''' (their employees' call names). Pending adds, changes and deletes are written by SaveChanges.
    ''' </summary>
    <RepositoryComponent>
    Public Class EmploymentRepository
        Inherits RowsRepositoryBase(Of EmploymentModel, ADR_Beschäftigungen)
        Implements IEmploymentRepository

        Public Sub New(contextFactory As Func(Of Entities))
            MyBase.New(contextFactory)
        End Sub

        Public Overrides Sub Add(employment As EmploymentModel) Implements IEmploymentRepository.Add
            MyBase.Add(employment)
        End Sub

        Public Overrides Sub Delete(employment As EmploymentModel) Implements IEmploymentRepository.Delete
            MyBase.Delete(employment)
        End Sub

        Public Overrides Sub MarkAsChanged(employment As EmploymentModel) Implements IEmploymentRepository.MarkAsChanged
            MyBase.MarkAsChanged(employment)
        End Sub

        Public Overrides Sub ClearChanges() Implements IEmploymentRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub

        Public Function GetEmployment(employmentUID As Guid) As EmploymentModel Implements IEmploymentRepository.GetEmployment
            Return GetEmployments(Function(context) context.ADR_BeschäftigungenSet.Where(Function(x) x.BeschäftigungUID = employmentUID), Function(x) x.EmploymentUID = employmentUID).FirstOrDefault()
        End Function

        ''' <summary>
        ''' All employments of the employee who holds the given employment.
        ''' </summary>
        Public Function GetEmployments(employmentUID As Guid) As List(Of EmploymentModel) Implements IEmploymentRepository.GetEmployments
            Dim employeeUID = If(_changed.Concat(_added).FirstOrDefault(Function(x) x.EmploymentUID = employmentUID)?.EmployeeUID, Guid.Empty)
            Return GetEmployments(Function(context) context.ADR_BeschäftigungenSet.Where(Function(x) x.MitarbeiterUID = employeeUID OrElse
                                      context.ADR_BeschäftigungenSet.Any(Function(e) e.BeschäftigungUID = employmentUID AndAlso e.MitarbeiterUID = x.MitarbeiterUID)),
                                  Function(x) x.EmploymentUID = employmentUID OrElse x.EmployeeUID = employeeUID)
        End Function

        ''' <summary>
        ''' The stored employments that the filter picks, the pending ones in place of their rows,
        ''' and the added ones that localQuery keeps.
        ''' </summary>
        Private Function GetEmployments(filter As Func(Of Entities, IQueryable(Of ADR_Beschäftigungen)), localQuery As Func(Of EmploymentModel, Boolean)) As List(Of EmploymentModel)
            Dim pending = GetPendingKeys()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                Dim rows = (From e In filter(context)
                            Where Not pending.Contains(e.BeschäftigungUID)
                            Select e,
                                firm = context.FST_FirmenSet.Where(Function(x) x.FirmaUID = e.FirmaUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                costCenter = context.FST_KostenstellenSet.Where(Function(x) x.KostenstelleUID = e.KostenstelleUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                group = context.FST_MitarbeitergruppenSet.Where(Function(x) x.MitarbeitergruppeUID = e.MitarbeitergruppeUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                stampmodel = context.FST_StempelmodelleSet.Where(Function(x) x.StempelmodellUID = e.StempelmodellUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                business = context.FST_BetriebeSet.Where(Function(x) x.BetriebUID = e.StammbetriebUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                department = context.FST_AbteilungenSet.Where(Function(x) x.AbteilungUID = e.StammabteilungUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                workplace = context.FST_ArbeitsplätzeSet.Where(Function(x) x.ArbeitsplatzUID = e.StammarbeitsplatzUID).Select(Function(x) x.Bezeichnung).FirstOrDefault(),
                                activity = context.FST_TätigkeitenSet.Where(Function(x) x.TätigkeitUID = e.StammtätigkeitUID).Select(Function(x) x.Bezeichnung).FirstOrDefault()).ToList()
                Dim people = rows.SelectMany(Function(r) {r.e.VorgesetzterUID, r.e.Ausbilder1UID, r.e.Ausbilder2UID, r.e.Beurteiler1UID, r.e.Beurteiler2UID}).
                    Where(Function(x) x.HasValue).Select(Function(x) x.Value).Concat(rows.Select(Function(r) r.e.BeschäftigungUID)).Distinct().ToList()
                Dim names = (From b In context.ADR_BeschäftigungenSet
                             Where people.Contains(b.BeschäftigungUID)
                             Join a In context.ADRSet On b.MitarbeiterUID Equals a.MitarbeiterUID
                             Select b.BeschäftigungUID, a.Rufname).ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x.Rufname)
                Dim nameFor = Function(id As Guid?) As String
                                 Dim name As String = Nothing
                                 Return If(id.HasValue AndAlso names.TryGetValue(id.Value, name), name, Nothing)
                             End Function
                Dim result = rows.Select(Function(r)
                                             Dim employment = ToEmployment(r.e)
                                             employment.Employee = nameFor(r.e.BeschäftigungUID)
                                             employment.SettlementFirm = r.firm
                                             employment.CostCenter = r.costCenter
                                             employment.EmployeeGroup = r.group
                                             employment.Stampmodel = r.stampmodel
                                             employment.DefaultCompany = r.business
                                             employment.DefaultDepartment = r.department
                                             employment.DefaultWorkplace = r.workplace
                                             employment.DefaultActivity = r.activity
                                             employment.Boss = nameFor(r.e.VorgesetzterUID)
                                             employment.Instructor1 = nameFor(r.e.Ausbilder1UID)
                                             employment.Instructor2 = nameFor(r.e.Ausbilder2UID)
                                             employment.Judge1 = nameFor(r.e.Beurteiler1UID)
                                             employment.Judge2 = nameFor(r.e.Beurteiler2UID)
                                             Return employment
                                         End Function).ToList()
                result.AddRange(_changed.Concat(_added).Where(localQuery))
                Return result
            End Using
        End Function

        Private Shared Function ToEmployment(row As ADR_Beschäftigungen) As EmploymentModel
            Return New EmploymentModel With {
                .EmploymentUID = row.BeschäftigungUID, .EmployeeUID = row.MitarbeiterUID, .Title = row.Bezeichnung, .Id = row.BeschäftigungId,
                .Status = CType(row.Status, Beschäftigungsstatus), .EmploymentBegin = row.Von, .EmploymentEnd = row.Bis, .TestPieceBegin = row.ProbeVon, .TestPieceEnd = row.ProbeBis,
                .CalculationModelUID = row.AbrechnungsmodellUID, .SettlementFirmUID = row.FirmaUID, .CostCenterUID = row.KostenstelleUID, .EmployeeGroupUID = row.MitarbeitergruppeUID,
                .TaxDataUID = row.STUID, .SocialInsuranceDataUID = row.SVUID, .Note = row.Notiz, .SortPrefix = row.SortPrefix, .SortId = row.SortId,
                .BossUID = row.VorgesetzterUID, .Position = row.Position, .InstructorUID1 = row.Ausbilder1UID, .InstructorUID2 = row.Ausbilder2UID,
                .JudgeUID1 = row.Beurteiler1UID, .JudgeUID2 = row.Beurteiler2UID, .StampmodelUID = row.StempelmodellUID,
                .ExportLohnManagerEmployeeId = row.ExportIdLohnManagerMitarbeiter, .ExportLohnManagerEmploymentId = row.ExportIdLohnManagerBeschäftigung,
                .ExportDatev = row.ExportIdDatev, .ExportServiceNumber = row.ExportIdBedienernummer,
                .StopLightHoursMinus2 = row.AmpelAbStundenminus2, .StopLightHoursMinus1 = row.AmpelAbStundenminus1, .StopLightHoursPlus1 = row.AmpelAbStundenplus1, .StopLightHoursPlus2 = row.AmpelAbStundenplus2,
                .TimeAccountType = CType(row.Zeitkontoart, Zeitkontoart), .ShowInAushangManager = row.ImAushangManagerAnzeigen,
                .DefaultCompanyUID = row.StammbetriebUID, .DefaultDepartmentUID = row.StammabteilungUID, .DefaultWorkplaceUID = row.StammarbeitsplatzUID, .DefaultActivityUID = row.StammtätigkeitUID,
                .EmployeeType = CType(row.Mitarbeitertyp, MitarbeiterTyp), .EmployeeCategory = CType(row.Mitarbeiterkategorie, MitarbeiterKategorie), .Storno = row.Storno,
                .ApplicationForLeaveToUID = row.UrlaubsanfrageAnUID, .TimeAccountStart = row.ZeitkontoVon, .TimeAccountEnd = row.ZeitkontoBis,
                .EntryState = CType(row.Erfassungsstatus, ErfassungsstatusEnum), .EmployeeSortGroupUID = row.MitarbeiterSortiergruppeUID,
                .YearDaysMax = row.JahrestageMax, .YearDaysMin = row.JahrestageMin, .MonthDaysMax = row.MonatstageMax, .MonthDaysMin = row.MonatstageMin,
                .WeekDaysMax = row.WochentageMax, .WeekDaysMin = row.WochentageMin, .MonthPaymentMax = row.MonatsverdienstMax, .MonthPaymentMin = row.MonatsverdienstMin,
                .YearHoursMax = row.JahresstundenMax, .YearHoursMin = row.JahresstundenMin, .MonthHoursMax = row.MonatsstundenMax, .MonthHoursMin = row.MonatsstundenMin,
                .WeekHoursMax = row.WochenstundenMax, .WeekHoursMin = row.WochenstundenMin, .SortText = row.Sortiertext, .SpeechOutput = row.Sprachausgabe,
                .VisibilityRight = CType(row.Sichtbarkeitsberechtigung, Sichtbarkeitslevel), .TrialPeriodEnd = row.ProbezeitEnde, .TrialPeriodMonths = row.ProbezeitDauer,
                .DocumentFolder = row.DokumenteOrdner, .DocumentPrefix = row.DokumentePräfix, .DocumentSuffix = row.DokumenteSuffix, .Color = row.Farbe}
        End Function

        Protected Overrides Sub CopyTo(employment As EmploymentModel, row As ADR_Beschäftigungen)
            With employment
                row.MitarbeiterUID = .EmployeeUID : row.Bezeichnung = .Title : row.BeschäftigungId = .Id : row.Status = .Status
                row.Von = .EmploymentBegin : row.Bis = .EmploymentEnd : row.ProbeVon = .TestPieceBegin : row.ProbeBis = .TestPieceEnd
                row.AbrechnungsmodellUID = .CalculationModelUID : row.FirmaUID = .SettlementFirmUID : row.KostenstelleUID = .CostCenterUID : row.MitarbeitergruppeUID = .EmployeeGroupUID
                row.STUID = .TaxDataUID : row.SVUID = .SocialInsuranceDataUID : row.Notiz = .Note : row.SortPrefix = .SortPrefix : row.SortId = .SortId
                row.VorgesetzterUID = .BossUID : row.Position = .Position : row.Ausbilder1UID = .InstructorUID1 : row.Ausbilder2UID = .InstructorUID2
                row.Beurteiler1UID = .JudgeUID1 : row.Beurteiler2UID = .JudgeUID2 : row.StempelmodellUID = .StampmodelUID
                row.ExportIdLohnManagerMitarbeiter = .ExportLohnManagerEmployeeId : row.ExportIdLohnManagerBeschäftigung = .ExportLohnManagerEmploymentId
                row.ExportIdDatev = .ExportDatev : row.ExportIdBedienernummer = .ExportServiceNumber
                row.AmpelAbStundenminus2 = .StopLightHoursMinus2 : row.AmpelAbStundenminus1 = .StopLightHoursMinus1 : row.AmpelAbStundenplus1 = .StopLightHoursPlus1 : row.AmpelAbStundenplus2 = .StopLightHoursPlus2
                row.Zeitkontoart = .TimeAccountType : row.ImAushangManagerAnzeigen = .ShowInAushangManager
                row.StammbetriebUID = .DefaultCompanyUID : row.StammabteilungUID = .DefaultDepartmentUID : row.StammarbeitsplatzUID = .DefaultWorkplaceUID : row.StammtätigkeitUID = .DefaultActivityUID
                row.Mitarbeitertyp = .EmployeeType : row.Mitarbeiterkategorie = .EmployeeCategory : row.Storno = .Storno
                row.UrlaubsanfrageAnUID = .ApplicationForLeaveToUID : row.ZeitkontoVon = .TimeAccountStart : row.ZeitkontoBis = .TimeAccountEnd
                row.Erfassungsstatus = .EntryState : row.MitarbeiterSortiergruppeUID = .EmployeeSortGroupUID
                row.JahrestageMax = .YearDaysMax : row.JahrestageMin = .YearDaysMin : row.MonatstageMax = .MonthDaysMax : row.MonatstageMin = .MonthDaysMin
                row.WochentageMax = .WeekDaysMax : row.WochentageMin = .WeekDaysMin : row.MonatsverdienstMax = .MonthPaymentMax : row.MonatsverdienstMin = .MonthPaymentMin
                row.JahresstundenMax = .YearHoursMax : row.JahresstundenMin = .YearHoursMin : row.MonatsstundenMax = .MonthHoursMax : row.MonatsstundenMin = .MonthHoursMin
                row.WochenstundenMax = .WeekHoursMax : row.WochenstundenMin = .WeekHoursMin : row.Sortiertext = .SortText : row.Sprachausgabe = .SpeechOutput
                row.Sichtbarkeitsberechtigung = .VisibilityRight : row.ProbezeitEnde = .TrialPeriodEnd : row.ProbezeitDauer = .TrialPeriodMonths
                row.DokumenteOrdner = .DocumentFolder : row.DokumentePräfix = .DocumentPrefix : row.DokumenteSuffix = .DocumentSuffix : row.Farbe = .Color
            End With
        End Sub

        Public Overrides Sub SaveChanges() Implements IEmploymentRepository.SaveChanges
            MyBase.SaveChanges()
        End Sub

        Protected Overrides Function GetRows(context As Entities) As DbSet(Of ADR_Beschäftigungen)
            Return context.ADR_BeschäftigungenSet
        End Function

        Protected Overrides Function GetKey(item As EmploymentModel) As Guid
            Return item.EmploymentUID
        End Function

        Protected Overrides Function GetKey(row As ADR_Beschäftigungen) As Guid
            Return row.BeschäftigungUID
        End Function

        Protected Overrides Function HasKeyIn(keys As List(Of Guid)) As Expression(Of Func(Of ADR_Beschäftigungen, Boolean))
            Return Function(x) keys.Contains(x.BeschäftigungUID)
        End Function

        Protected Overrides Function NewRow(item As EmploymentModel) As ADR_Beschäftigungen
            Return New ADR_Beschäftigungen With {.BeschäftigungUID = item.EmploymentUID}
        End Function
    End Class
End Namespace
