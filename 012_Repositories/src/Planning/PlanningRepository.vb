' Loads stored plans for a date interval and arranges them into display groups by business and
' activity. The public entry opens one context; the context overload then reads the plans, builds
' one entry per matching employment with its days, and files each plan under the day of its
' booking date. Only employments that received at least one plan are kept. These are then bucketed
' by default business and default activity into titled, colored groups.
Imports System.Data.Entity

Namespace Planning
    Partial Public Class PlanningRepository
        Implements Models.Planning.IPlanningRepository

        ''' <summary>
        ''' Each public request calls this for a new context, which the Using block disposes.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Uses a fresh context from the factory and disposes it before returning, so the returned
        ''' groups are plain model objects already filled.
        ''' </summary>
        Public Function GetPlansGroupedByActivity(filter As Models.Planning.FilterParameter) As IList(Of Models.Planning.Group) Implements Models.Planning.IPlanningRepository.GetPlansGroupedByActivity
            Using context = _contextFactory.Invoke().SetAsReadOnly()
                ' Opening the connection explicitly keeps it open across the several queries
                ' below. Otherwise Entity Framework opens and closes it for each query. Disposing
                ' the context closes it.
                context.Database.Connection.Open()

                Return GetPlansGroupedByActivity(context, filter)
            End Using
        End Function

        ''' <summary>
        ''' Callers passing their own context keep ownership of it. Employments without plans in the
        ''' interval are already dropped here, so a business or activity shows up only if some plan
        ''' was found for it.
        ''' </summary>
        Public Function GetPlansGroupedByActivity(context As Lorvator.DataModels.HumanResources.Entities, filter As Models.Planning.FilterParameter) As IList(Of Models.Planning.Group)
            Dim employmentGroups = GetEmploymentGroupedPlans(context, filter)
            ' Maps each default business to the distinct default activities of its employments.
            ' For example, employments (B1,A1), (B1,A1) and (B1,A2) give B1 -> {A1, A2}.
            Dim employmentGroupsByBusiness = (From employment In employmentGroups Group By employment.DefaultBusinessId Into Group).ToDictionary(Function(k) k.DefaultBusinessId, Function(v) v.Group.Select(Function(s) s.DefaultActivityId).Distinct())
            Dim ids = employmentGroups.Select(Function(employment) employment.DefaultActivityId)
            ' Names and colors of all default activities come from one query; duplicate ids do not
            ' change the result.
            Dim activities = context.FST_TätigkeitenSet.Where(Function(activity) ids.Contains(activity.TätigkeitUID)).Select(Function(activity) New With {Key activity.TätigkeitUID, Key activity.Farbe, Key activity.Bezeichnung}).ToDictionary(Function(k) k.TätigkeitUID, Function(v) (v.Bezeichnung, v.Farbe))
            Dim businessIds = employmentGroupsByBusiness.Keys.ToList()
            Dim businesses = context.FST_BetriebeSet.Where(Function(business) businessIds.Contains(business.BetriebUID)).Select(Function(business) New With {Key business.BetriebUID, Key business.Kürzel}).ToDictionary(Function(k) k.BetriebUID, Function(v) v.Kürzel)
            Dim groups = New List(Of Models.Planning.Group)
            Dim businessCode As String = Nothing
            Dim activityInfo As (Name As String, Color As Integer) = Nothing

            For Each employmentBusinessGroup In employmentGroupsByBusiness
                ' A business or activity missing from its lookup silently skips that pair, so its
                ' employments appear in no group.
                If businesses.TryGetValue(employmentBusinessGroup.Key, businessCode) Then
                    For Each activityGroup In employmentBusinessGroup.Value
                        If activities.TryGetValue(activityGroup, activityInfo) Then
                            ' The group Id is the activity id, so the same activity under two
                            ' businesses gives two groups with the same Id. A business code B1 and
                            ' activity name Kitchen give the title B1-Kitchen.
                            Dim group = New Global.Models.Planning.Group() With {.Color = activityInfo.Color, .Id = activityGroup, .Titel = $"{businessCode}-{activityInfo.Name}"}
                            ' Takes every employment entry with exactly this business and activity
                            ' pair.
                            group.GroupedPlans.AddRangeIfNotAlreadyIncluded(employmentGroups.Where(Function(s) s.DefaultBusinessId = employmentBusinessGroup.Key AndAlso s.DefaultActivityId = activityGroup))
                            groups.Add(group)
                        End If
                    Next
                End If
            Next

            Return groups
        End Function

        Private Function GetEmploymentGroupedPlans(context As Lorvator.DataModels.HumanResources.Entities, filter As Models.Planning.FilterParameter) As IList(Of Models.Planning.EmploymentGroupedPlans)
            Dim plans = GetPlans(context, filter)
            Return GetEmploymentGroupedPlans(context, plans, filter)
        End Function
        Private Function GetEmploymentGroupedPlans(context As Lorvator.DataModels.HumanResources.Entities, plans As IList(Of Models.Planning.Plan), filter As Models.Planning.FilterParameter) As IList(Of Models.Planning.EmploymentGroupedPlans)
            ' A missing filter list becomes empty. Since all three Contains tests must pass, any
            ' missing list yields no employments at all.
            Dim businesses = If(filter.Businesses, {})
            Dim departments = If(filter.Departments, {})
            ' Categories are turned into integers to compare them with the stored category column.
            Dim employmentKategories As List(Of Integer) = (If(filter.EmploymentCategories, {}).Cast(Of Integer)()).ToList()
            Dim employmentGroupsQuery = From employment In context.ADR_BeschäftigungenSet
                                        Join employee In context.ADRSet
                                            On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                                        Where businesses.Contains(employment.StammbetriebUID) AndAlso
                                            departments.Contains(employment.StammabteilungUID) AndAlso
                                            employmentKategories.Contains(employment.Mitarbeiterkategorie)
                                        Select New Models.Planning.EmploymentGroupedPlans() With {
                                            .Id = employment.BeschäftigungUID,
                                            .Sort = employee.Suchcode,
                                            .Titel = employee.Rufname,
                                            .Type = Models.Planning.GroupTypes.Employment,
                                            .IntervalStart = filter.IntervalStart,
                                            .IntervalEnd = filter.IntervalEnd,
                                            .DefaultBusinessId = employment.StammbetriebUID,
                                            .DefaultDepartmentId = employment.StammabteilungUID,
                                            .DefaultWorkplaceId = employment.StammarbeitsplatzUID,
                                            .DefaultActivityId = employment.StammtätigkeitUID
                                        }
            ' ToList runs the query; every entry gets a copy of the filter's interval bounds.
            Dim employmentGroups As List(Of Models.Planning.EmploymentGroupedPlans) = employmentGroupsQuery.ToList()

            ' SetDays must run before filling, because a plan is only placed into an existing
            ' entry of Days whose Day equals its booking date.
            employmentGroups.ForEach(Sub(s) s.SetDays())

            Return FillEmploymentDayPlans(context, employmentGroups, plans)
        End Function

        Private Function FillEmploymentDayPlans(context As Lorvator.DataModels.HumanResources.Entities, employmentGroups As IList(Of Models.Planning.EmploymentGroupedPlans), plans As IList(Of Models.Planning.Plan)) As IList(Of Models.Planning.EmploymentGroupedPlans)
            ' A Nothing argument gives an empty result instead of an exception.
            If employmentGroups Is Nothing OrElse plans Is Nothing Then Return New List(Of Models.Planning.EmploymentGroupedPlans)

            ' ToDictionary throws if two entries share an Id.
            Dim employments = employmentGroups.ToDictionary(Function(k) k.Id, Function(v) v)
            Dim groups = New List(Of Models.Planning.EmploymentGroupedPlans)
            Dim employment As Models.Planning.EmploymentGroupedPlans = Nothing

            For Each plan In plans
                If employments.TryGetValue(plan.EmploymentId, employment) Then
                    ' The match uses exact equality, so a plan whose booking date has no equal day
                    ' in Days is dropped.
                    Dim dayPlan = employment.Days.FirstOrDefault(Function(s) s.Day = plan.BookingDate)
                    If dayPlan IsNot Nothing Then
                        dayPlan.Plans.Add(plan)
                        ' Each employment is added once, at its first placed plan. The result
                        ' therefore follows plan order and leaves out employments with no placed
                        ' plan.
                        If Not groups.Contains(employment) Then groups.Add(employment)
                    End If
                End If
            Next

            Return groups
        End Function

        ''' <summary>
        ''' The stored plans of the filter's interval (both days inclusive) with the colors of their
        ''' business, department, workplace and activity.
        ''' </summary>
        Private Shared Function GetPlans(context As Lorvator.DataModels.HumanResources.Entities, filter As Models.Planning.FilterParameter) As IList(Of Models.Planning.Plan)
            ' The inner joins drop plans whose workplace or activity row is missing, and plans
            ' whose workplace has no business or department row. Business and department are taken
            ' from the workplace, not from the plan itself. A missing break or hours value becomes
            ' 0.
            Return (From plan In context.PläneSet
                    Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                    Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
                    Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                    Join activity In context.FST_TätigkeitenSet On plan.TätigkeitUID Equals activity.TätigkeitUID
                    Where plan.Buchungsdatum >= filter.IntervalStart AndAlso plan.Buchungsdatum <= filter.IntervalEnd
                    Select New Models.Planning.Plan With {
                        .PlanId = plan.PlanUID,
                        .EmploymentId = plan.BeschäftigungUID,
                        .BookingDate = plan.Buchungsdatum,
                        .From = plan.Von,
                        .Until = plan.Bis,
                        .State = CType(plan.Planstatus, HumanResourcesEnums.PlanStatus),
                        .Break = If(plan.Pause, 0),
                        .Hours = If(plan.Stunden, 0),
                        .BusinessId = business.BetriebUID,
                        .BusinessColor = business.Farbe,
                        .DepartmentId = department.AbteilungUID,
                        .DepartmentColor = department.Farbe,
                        .WorkplaceId = workplace.ArbeitsplatzUID,
                        .WorkplaceColor = workplace.Farbe,
                        .ActivityId = activity.TätigkeitUID,
                        .ActivityColor = activity.Farbe}).ToList()
        End Function
    End Class
End Namespace
