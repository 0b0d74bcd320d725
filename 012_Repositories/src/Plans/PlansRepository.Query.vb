Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources

Namespace Plans
Partial Public Class PlansRepository

    ''' <summary>
    ''' A stored plan as a model, the reverse of the mapping SaveNewPlans writes.
    ''' </summary>
    Private Shared ReadOnly _toModel As Expression(Of Func(Of Pläne, Models.Plans.Plan)) =
        Function(x) New Models.Plans.Plan With {
            .PlanId = x.PlanUID,
            .WorkplaceId = x.ArbeitsplatzUID,
            .EmploymentId = x.BeschäftigungUID,
            .Until = x.Bis,
            .Day = x.Buchungsdatum,
            .Type = CType(x.Einsatztyp, PlanEinsatztyp),
            .CreatedAt = x.Erstellt,
            .CreatorId = x.ErstelltVonUID,
            .UnmannedPlanState = CType(x.FreierEinsatzStatus, PlanFreierEinsatzStatus),
            .ChangedAt = x.Geändert,
            .ChangedBy = x.GeändertVonUID,
            .DefaultSalary = If(x.Grundlohn, 0),
            .HappeningId = x.HappeningUID,
            .Costs = If(x.Kosten, 0),
            .CostsModelId = x.KostenmodellUID,
            .EmploymentState = CType(x.Mitarbeiterstatus, PlanMitarbeiterstatus),
            .EmploymentStateNote = x.Mitarbeiterstatusnotiz,
            .Note = x.Notiz,
            .Break = If(x.Pause, 0),
            .Break1Until = x.Pause1Bis,
            .Break1From = x.Pause1Von,
            .Break2Until = x.Pause2Bis,
            .Break2From = x.Pause2Von,
            .State = CType(x.Planstatus, PlanStatus),
            .Source = CType(x.Quelle, PlanQuelle),
            .SourceId = x.QuellUID,
            .ShiftId = x.SchichtUID,
            .Hours = If(x.Stunden, 0),
            .DayPartId = x.TagesabschnittUID,
            .SwitchState = CType(x.Tauschstatus, PlanTauschstatus),
            .ActivityId = x.TätigkeitUID,
            .EventId = x.VeranstaltungUID,
            .PublishedAt = x.Veröffentlicht,
            .PublishedBy = x.VeröffentlichtVonUID,
            .From = x.Von,
            .TimeTypeId = x.ZeittypUID}

    ''' <summary>
    ''' The stored plans that match a query on their rows, with the names and colors of their links.
    ''' </summary>
    Friend Shared Function GetDbPlans(context As Entities, query As Expression(Of Func(Of Pläne, Boolean))) As List(Of Models.Plans.Plan)
        Dim result = context.PläneSet.Where(query).Select(_toModel).ToList()
        SetPlanInformation(context, result)
        Return result
    End Function

    ''' <summary>
    ''' The stored plans that match a query on the plan models, with the names and colors of their
    ''' links.
    ''' </summary>
    Friend Shared Function GetDbPlans(context As Entities, query As Expression(Of Func(Of Models.Plans.Plan, Boolean))) As List(Of Models.Plans.Plan)
        Dim result = context.PläneSet.Select(_toModel).Where(query).ToList()
        SetPlanInformation(context, result)
        Return result
    End Function

    ''' <summary>
    ''' Copies the employee's and the company's data of a plan's employment onto it; a free plan
    ''' (no employment) keeps none.
    ''' </summary>
    Private Shared Sub SetEmploymentInfo(plan As Models.Plans.Plan, context As Entities)
        Dim info = (From employment In context.ADR_BeschäftigungenSet
                    Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                    Where employment.BeschäftigungUID = plan.EmploymentId
                    Select New With {employee.Geschlecht, employment.Mitarbeiterkategorie, employee.Rufname, employee.Suchcode, employment.FirmaUID,
                                     .Company = context.FST_FirmenSet.Where(Function(c) c.FirmaUID = employment.FirmaUID).Select(Function(c) c.Bezeichnung).FirstOrDefault()}).FirstOrDefault()
        If info Is Nothing Then Exit Sub

        plan.EmployeeGender = info.Geschlecht
        plan.EmploymentCategory = CType(info.Mitarbeiterkategorie, MitarbeiterKategorie)
        plan.EmploymentNickname = info.Rufname
        plan.EmploymentCode = info.Suchcode
        plan.EmploymentCompanyId = info.FirmaUID
        plan.EmploymentCompanyName = info.Company
    End Sub

    ''' <summary>
    ''' Each workplace of the links with its business, cost center and department.
    ''' </summary>
    Private Shared Function GetWorkplaces(context As Entities, links As Links) As Dictionary(Of Guid, WorkplaceData)
        Return (From w In context.FST_ArbeitsplätzeSet
                Join b In context.FST_BetriebeSet On w.BetriebUID Equals b.BetriebUID
                Join c In context.FST_KostenstellenSet On w.KostenstelleUID Equals c.KostenstelleUID
                Join d In context.FST_AbteilungenSet On w.AbteilungUID Equals d.AbteilungUID
                Where links.WorkplaceIds.Contains(w.ArbeitsplatzUID)
                Select New WorkplaceData With {
                    .Business = New BusinessData With {.Id = b.BetriebUID, .Color = b.Farbe, .DayChange = b.Tageswechsel, .DayChangeType = CType(b.TageswechselTyp, Tageswechseltypen), .Name = b.Bezeichnung, .Shortname = b.Kürzel, .SortId = b.SortId},
                    .Costcenter = New OrganizationTypeData With {.Id = c.KostenstelleUID, .Color = c.Farbe, .Name = c.Bezeichnung, .Shortname = c.Kürzel, .SortId = c.SortId},
                    .Department = New OrganizationTypeData With {.Id = d.AbteilungUID, .Color = d.Farbe, .Name = d.Bezeichnung, .Shortname = d.Kürzel, .SortId = d.SortId},
                    .Workplace = New OrganizationTypeData With {.Id = w.ArbeitsplatzUID, .Color = w.Farbe, .Name = w.Bezeichnung, .Shortname = w.Kürzel, .SortId = w.SortId}}).
                ToDictionary(Function(x) x.Workplace.Id)
    End Function

End Class

''' <summary>
''' Plan queries that other repositories run on their own context.
''' </summary>
Friend Module PlanQueries

    <Extension>
    Friend Function GetDbPlans(context As Entities, query As Expression(Of Func(Of Models.Plans.Plan, Boolean))) As List(Of Models.Plans.Plan)
        Return PlansRepository.GetDbPlans(context, query)
    End Function

    ''' <summary>
    ''' The plan states that count as valid plans: published and approved.
    ''' </summary>
    Friend Function GetOkPlanStateIntegers() As Integer()
        Return {PlanStatus.Veröffentlicht, PlanStatus.Genehmigt}
    End Function

End Module
End Namespace
