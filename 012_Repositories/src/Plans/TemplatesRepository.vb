' Loads plan templates from the BedarfSet rows that a predicate selects, together with their plan
' rows, enriched with activity, workplace, business, cost center, department and event details.
' Both public overloads build a predicate and pass it to a private GetTemplates, which opens one
' context and runs every query through it. Templates are loaded first. AddPlans then loads their
' plan rows, and SetPlanTemplateDetails fills those rows from a few batched queries. The ids
' gathered once into a Links object drive those queries, and the results are joined back to the
' plans in memory through dictionaries.
Imports System.Linq.Expressions

Namespace Plans
  Partial Public Class TemplatesRepository
    Implements Models.Plans.ITemplatesRepository

    ''' <summary>
    ''' Each call to the private GetTemplates takes a fresh context from this factory and disposes
    ''' it when done, so no context outlives a call.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
      _contextFactory = contextFactory
    End Sub

    Public Function GetTemplates() As IList(Of Models.Plans.Templates.Template) Implements Models.Plans.ITemplatesRepository.GetTemplates
      ' Excludes only rows whose Storno is True, whatever their BetriebUID.
      Return GetTemplates(Function(x) x.Storno = False)
    End Function

    Public Function GetTemplates(businessId As Guid) As IList(Of Models.Plans.Templates.Template) Implements Models.Plans.ITemplatesRepository.GetTemplates
      ' Also keeps rows with an empty BetriebUID next to those of the given business. Rows with a
      ' BetriebUID of A or Empty match for businessId A, but a row with B does not.
      Return GetTemplates(Function(x) x.Storno = False AndAlso (x.BetriebUID = Guid.Empty OrElse x.BetriebUID = businessId))
    End Function

    Private Function GetTemplates(query As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Bedarf, Boolean))) As List(Of Models.Plans.Templates.Template)
      ' The Using disposes the context when the method returns. All results are materialized with
      ' ToList before that, so nothing later queries the disposed context.
      Using context = _contextFactory()
        context.SetAsReadOnly()
        ' Opening the connection explicitly keeps it open across the several queries below,
        ' instead of letting Entity Framework open and close it once per query.
        context.Database.Connection.Open()
        Return GetTemplates(context, query)
      End Using
    End Function

    Private Function GetTemplates(context As Lorvator.DataModels.HumanResources.Entities, query As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Bedarf, Boolean))) As List(Of Models.Plans.Templates.Template)
      ' The predicate is an Expression, so it is translated into the SQL WHERE clause rather than
      ' run in memory.
      Dim templates = (From template In context.BedarfSet.Where(query) Select New Models.Plans.Templates.Template With {.BusinessId = template.BetriebUID,
                                                                                                                       .Id = template.BDUID,
                                                                                                                       .Name = template.BDName}).ToList
      AddPlans(context, templates)
      Return templates
    End Function

    Private Shared Sub AddPlans(context As Lorvator.DataModels.HumanResources.Entities, templates As List(Of Models.Plans.Templates.Template))
      ' Skips the plan query when there is nothing to attach plans to.
      If templates.Count = 0 Then Exit Sub

      Dim templatesById As New Dictionary(Of Guid, Models.Plans.Templates.Template)

      Dim templateIds As New List(Of Guid)
      For Each template In templates
        ' Dictionary.Add throws if two templates share an Id.
        templatesById.Add(template.Id, template)
        templateIds.Add(template.Id)
      Next
      Dim planTemplates = GetPlanTemplates(context, templateIds)
      For Each plan In planTemplates
        ' Each plan goes to the template whose Id equals its TemplateId. The plan query only
        ' returns rows for the ids collected above.
        templatesById(plan.TemplateId).Plans.Add(plan)
      Next
    End Sub

    Private Shared Function GetPlanTemplates(context As Lorvator.DataModels.HumanResources.Entities, templateIds As IEnumerable(Of Guid)) As List(Of Models.Plans.Templates.TemplatePlan)
      ' Rows with a null BDUID, APUID or TÄUID are filtered out in SQL, so the .Value calls in the
      ' projection cannot fail. Null anz becomes 0 and null Pause or Std becomes 0.0, while
      ' EventId stays nullable.
      Dim planTemplates = (From plan In context.Bedarf_SchablonenSet Where plan.BDUID IsNot Nothing AndAlso templateIds.Contains(plan.BDUID.Value) AndAlso plan.APUID IsNot Nothing AndAlso plan.TÄUID IsNot Nothing
                           Select New Models.Plans.Templates.TemplatePlan With {.ActivityId = plan.TÄUID.Value,
                                                                                .Amount = If(plan.anz Is Nothing, 0, plan.anz),
                                                                                .Break = If(plan.Pause Is Nothing, 0.0R, plan.Pause),
                      .EventId = plan.EVUID,
                      .From = plan.von,
                      .Hours = If(plan.Std Is Nothing, 0.0R, plan.Std),
                      .Id = plan.BDSUID,
                      .Note = plan.Notiz,
                      .TemplateId = plan.BDUID.Value,
                      .Until = plan.bis,
                      .WorkplaceId = plan.APUID.Value}).ToList
      ' Runs only after ToList, so the detail queries work on materialized plans.
      SetPlanTemplateDetails(context, planTemplates)
      Return planTemplates
    End Function

    Private Shared Sub SetPlanTemplateDetails(context As Lorvator.DataModels.HumanResources.Entities, plans As List(Of Models.Plans.Templates.TemplatePlan))
      If plans.Count = 0 Then Exit Sub

      ' The links are built once. Both the always-available data and the events read them, and
      ' SetEvents updates the plans listed in them.
      Dim links = GetLinkInformation(plans)
      SetAlwaysAvailableData(context, plans, links)
      SetEvents(context, links)
    End Sub

    Private Shared Function GetLinkInformation(plans As List(Of Models.Plans.Templates.TemplatePlan)) As Links
      Dim activityIds As New HashSet(Of Guid)
      Dim eventIds As New HashSet(Of Guid)
      Dim plansWithEvents As New List(Of Models.Plans.Templates.TemplatePlan)
      Dim workplaceIds As New HashSet(Of Guid)
      ' The HashSets keep each id once. Three plans on the same workplace yield a single workplace
      ' id for the query. Only plans that have an EventId are remembered for SetEvents.
      For i = 0 To plans.Count - 1
        Dim tpl = plans(i)
        activityIds.Add(tpl.ActivityId)
        workplaceIds.Add(tpl.WorkplaceId)
        If tpl.EventId.HasValue Then
          eventIds.Add(tpl.EventId.Value)
          plansWithEvents.Add(tpl)
        End If
      Next
      Return New Links With {.ActivityIds = activityIds, .EventIds = eventIds, .PlansWithEvents = plansWithEvents, .WorkplaceIds = workplaceIds}
    End Function

    ''' <summary>
    ''' Uses one query for workplaces and one for activities, then looks up each plan by id in
    ''' memory instead of querying per plan.
    ''' </summary>
    Private Shared Sub SetAlwaysAvailableData(context As Lorvator.DataModels.HumanResources.Entities, plans As List(Of Models.Plans.Templates.TemplatePlan), links As Links)
      Dim workplaceInfos = GetWorkplaces(context, links)
      Dim activityInfos = GetActivities(context, links)
      For Each plan In plans
        Dim activityInfo = activityInfos(plan.ActivityId)
        Dim workplaceInfo = workplaceInfos(plan.WorkplaceId)
        plan.ActivityColor = activityInfo.Color
        plan.ActivityName = activityInfo.Name
        plan.ActivityShortname = activityInfo.Shortname
        plan.ActivitySortId = activityInfo.SortId
        plan.BusinessColor = workplaceInfo.Business.Color
        plan.BusinessDayChange = workplaceInfo.Business.DayChange
        plan.BusinessDayChangeType = workplaceInfo.Business.DayChangeType
        ' BusinessId comes from the workplace's business, not from the template row.
        plan.BusinessId = workplaceInfo.Business.Id
        plan.BusinessName = workplaceInfo.Business.Name
        plan.BusinessShortname = workplaceInfo.Business.Shortname
        plan.BusinessSortId = workplaceInfo.Business.SortId
        plan.CostcenterColor = workplaceInfo.Costcenter.Color
        plan.CostcenterId = workplaceInfo.Costcenter.Id
        plan.CostcenterName = workplaceInfo.Costcenter.Name
        plan.CostcenterSortId = workplaceInfo.Costcenter.SortId
        plan.DepartmentColor = workplaceInfo.Department.Color
        plan.DepartmentId = workplaceInfo.Department.Id
        plan.DepartmentName = workplaceInfo.Department.Name
        plan.DepartmentShortname = workplaceInfo.Department.Shortname
        plan.DepartmentSortId = workplaceInfo.Department.SortId
        plan.WorkplaceColor = workplaceInfo.Workplace.Color
        plan.WorkplaceName = workplaceInfo.Workplace.Name
        plan.WorkplaceShortname = workplaceInfo.Workplace.Shortname
        plan.WorkplaceSortId = workplaceInfo.Workplace.SortId
      Next
    End Sub

    ''' <summary>
    ''' Each workplace of the links with its business, cost center and department.
    ''' </summary>
    Private Shared Function GetWorkplaces(context As Lorvator.DataModels.HumanResources.Entities, links As Links) As Dictionary(Of Guid, WorkplaceData)
      ' Inner joins return a workplace only when its business, cost center and department rows all
      ' exist.
      Return (From w In context.FST_ArbeitsplätzeSet
              Join b In context.FST_BetriebeSet On w.BetriebUID Equals b.BetriebUID
              Join c In context.FST_KostenstellenSet On w.KostenstelleUID Equals c.KostenstelleUID
              Join d In context.FST_AbteilungenSet On w.AbteilungUID Equals d.AbteilungUID
              Where links.WorkplaceIds.Contains(w.ArbeitsplatzUID)
              Select New WorkplaceData With {
                .Business = New BusinessData With {.Id = b.BetriebUID, .Color = b.Farbe, .DayChange = b.Tageswechsel, .DayChangeType = CType(b.TageswechselTyp, HumanResourcesEnums.Tageswechseltypen), .Name = b.Bezeichnung, .Shortname = b.Kürzel, .SortId = b.SortId},
                .Costcenter = New OrganizationTypeData With {.Id = c.KostenstelleUID, .Color = c.Farbe, .Name = c.Bezeichnung, .Shortname = c.Kürzel, .SortId = c.SortId},
                .Department = New OrganizationTypeData With {.Id = d.AbteilungUID, .Color = d.Farbe, .Name = d.Bezeichnung, .Shortname = d.Kürzel, .SortId = d.SortId},
                .Workplace = New OrganizationTypeData With {.Id = w.ArbeitsplatzUID, .Color = w.Farbe, .Name = w.Bezeichnung, .Shortname = w.Kürzel, .SortId = w.SortId}}).
              ToDictionary(Function(x) x.Workplace.Id)
    End Function

    Private Shared Function GetActivities(context As Lorvator.DataModels.HumanResources.Entities, links As Links) As Dictionary(Of Guid, OrganizationTypeData)
      ' Keyed by activity id, so each plan's ActivityId finds its details.
      Return (From act In context.FST_TätigkeitenSet Where links.ActivityIds.Contains(act.TätigkeitUID)
                              Select New OrganizationTypeData With {.Color = act.Farbe,
                                .Id = act.TätigkeitUID, .Name = act.Bezeichnung, .Shortname = act.Kürzel, .SortId = act.SortId}).ToDictionary(Function(x) x.Id, Function(x) x)
    End Function

    Private Shared Sub SetEvents(context As Lorvator.DataModels.HumanResources.Entities, links As Links)
      ' Without events there is nothing to query or assign.
      If links.EventIds.Count = 0 Then Exit Sub

      ' Projects only the id and Bezeichnung, so just these two columns are read before building
      ' the lookup.
      Dim eventNames = (From x In context.EventsSet Where links.EventIds.Contains(x.EventUID) Select New With {x.EventUID, x.Bezeichnung}).ToDictionary(Function(x) x.EventUID, Function(x) x.Bezeichnung)
      For Each tpl In links.PlansWithEvents
        tpl.EventName = eventNames(tpl.EventId.Value)
      Next
    End Sub

    ''' <summary>
    ''' Carries the ids and plans collected in GetLinkInformation. The fields hold HashSets or a
    ''' List, and only enumeration and Contains are used on them.
    ''' </summary>
    Private Class Links
      Public ActivityIds As IEnumerable(Of Guid)
      Public EventIds As IEnumerable(Of Guid)
      Public PlansWithEvents As IEnumerable(Of Models.Plans.Templates.TemplatePlan)
      Public WorkplaceIds As IEnumerable(Of Guid)
    End Class

    ''' <summary>
    ''' Groups one workplace with its business, cost center and department, as one row of the joined
    ''' query.
    ''' </summary>
    Private Class WorkplaceData
      Public Property Business As BusinessData
      Public Property Costcenter As OrganizationTypeData
      Public Property Department As OrganizationTypeData
      Public Property Workplace As OrganizationTypeData
    End Class

    ''' <summary>
    ''' Shared shape for activities, workplaces, cost centers and departments.
    ''' </summary>
    Private Class OrganizationTypeData
      Public Property Id As Guid
      Public Property Color As Integer
      Public Property Name As String
      Public Property Shortname As String
      Public Property SortId As Integer
    End Class

    ''' <summary>
    ''' Extends the shared shape with the business's day change time and type.
    ''' </summary>
    Private Class BusinessData
      Public Property Id As Guid
      Public Property Color As Integer
      Public Property DayChange As TimeSpan
      Public Property DayChangeType As HumanResourcesEnums.Tageswechseltypen
      Public Property Name As String
      Public Property Shortname As String
      Public Property SortId As Integer
    End Class

  End Class
End Namespace
