Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
Partial Public Class PlansRepository
    Implements IGenericReadOnlyRepository(Of Plan, Guid)

    ''' <summary>
    ''' Each call creates its own context from this factory and disposes it before returning.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Builds the full joined plan projection and keeps the first plan whose PlanUID matches, so a
    ''' plan that lacks any of the required joined rows is not found, even if it is stored.
    ''' </summary>
    Public Function GetItem(id As Guid) As Plan Implements IGenericReadOnlyRepository(Of Plan, Guid).GetItem
        ' FirstOrDefault runs the query before the Using block disposes the context, so the
        ' returned Plan is already loaded.
        Using entities = _contextFactory.Invoke
            ' Returns Nothing when no plan has this UID.
            Return GetPlans(entities).FirstOrDefault(Function(x) x.PlanUID = id)
        End Using
    End Function

    ''' <summary>
    ''' Applies the query's expression to the projected Plan rows, so a filter can use any Plan
    ''' property, including joined names and colors, and returns a loaded list.
    ''' </summary>
    Public Function GetItems(query As IQuery(Of Plan)) As IEnumerable(Of Plan) Implements IGenericReadOnlyRepository(Of Plan, Guid).GetItems
        ' A null query is rejected before any context is created.
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Using entities = _contextFactory.Invoke
            entities.SetAsReadOnly
            ' ToList runs the query while the context is still open; a deferred query would fail
            ' after disposal.
            Return GetPlans(entities).Where(query.AsExpression).ToList
        End Using
    End Function

    ''' <summary>
    ''' The stored plans of employments, each with its activity, business, department and workplace,
    ''' the employee's contact data and the employment's home activity, business and department.
    ''' </summary>
    Private Shared Function GetPlans(entities As Entities) As IQueryable(Of Plan)
        ' Only composes the query; the caller executes it. The plain joins are inner joins, so a
        ' plan missing its workplace, activity, employment, employee, or the workplace's business
        ' or department is left out. Business and department come through the workplace, not the
        ' plan. The Group Join with DefaultIfEmpty pairs are left joins: if an employment's
        ' StammbetriebUID matches no business, the plan still appears with
        ' EmploymentDefaultBusinessUID holding that stored UID, color and SortId 0. The home
        ' workplace UID is copied without a join. The photo is the first small photo of the
        ' employee, or Nothing.
        Return From plan In entities.PläneSet
               Join workplace In entities.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
               Join business In entities.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
               Join department In entities.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
               Join activity In entities.FST_TätigkeitenSet On plan.TätigkeitUID Equals activity.TätigkeitUID
               Join employment In entities.ADR_BeschäftigungenSet On plan.BeschäftigungUID Equals employment.BeschäftigungUID
               Join employee In entities.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
               Group Join homeActivity In entities.FST_TätigkeitenSet On employment.StammtätigkeitUID Equals homeActivity.TätigkeitUID Into homeActivities = Group
               From homeActivity In homeActivities.DefaultIfEmpty()
               Group Join homeBusiness In entities.FST_BetriebeSet On employment.StammbetriebUID Equals homeBusiness.BetriebUID Into homeBusinesses = Group
               From homeBusiness In homeBusinesses.DefaultIfEmpty()
               Group Join homeDepartment In entities.FST_AbteilungenSet On employment.StammabteilungUID Equals homeDepartment.AbteilungUID Into homeDepartments = Group
               From homeDepartment In homeDepartments.DefaultIfEmpty()
               Select New Plan With {
                   .PlanUID = plan.PlanUID,
                   .BookingDay = plan.Buchungsdatum,
                   .PlanEnd = plan.Bis,
                   .PlanStart = plan.Von,
                   .State = CType(plan.Planstatus, HumanResourcesEnums.PlanStatus),
                   .ActivityUID = activity.TätigkeitUID,
                   .ActivityName = activity.Bezeichnung,
                   .ActivityColor = activity.Farbe,
                   .ActivityShortname = activity.Kürzel,
                   .ActivitySortId = activity.SortId,
                   .BusinessUID = business.BetriebUID,
                   .BusinessColor = business.Farbe,
                   .BusinessName = business.Bezeichnung,
                   .BusinessSortId = business.SortId,
                   .DepartmentUID = department.AbteilungUID,
                   .DepartmentColor = department.Farbe,
                   .DepartmentName = department.Bezeichnung,
                   .DepartmentSortId = department.SortId,
                   .WorkplaceUID = workplace.ArbeitsplatzUID,
                   .WorkplaceColor = workplace.Farbe,
                   .WorkplaceName = workplace.Bezeichnung,
                   .EmploymentUID = employment.BeschäftigungUID,
                   .DisplayEmploymentInStampWatch = employment.ImAushangManagerAnzeigen,
                   .Email = employee.Email,
                   .EmployeeFoto = entities.ADR_FotosSet.Where(Function(f) f.MitarbeiterUID = employee.MitarbeiterUID).Select(Function(f) f.FotoKlein).FirstOrDefault(),
                   .EmployeeName = employee.Rufname,
                   .Telefone = employee.Telefon,
                   .EmploymentDefaultActivityUID = employment.StammtätigkeitUID,
                   .EmploymentDefaultActivityColor = If(homeActivity Is Nothing, 0, homeActivity.Farbe),
                   .EmploymentDefaultActivityShortname = homeActivity.Kürzel,
                   .EmploymentDefaultActivitySortId = If(homeActivity Is Nothing, 0, homeActivity.SortId),
                   .EmploymentDefaultBusinessUID = employment.StammbetriebUID,
                   .EmploymentDefaultBusinessColor = If(homeBusiness Is Nothing, 0, homeBusiness.Farbe),
                   .EmploymentDefaultBusinessName = homeBusiness.Bezeichnung,
                   .EmploymentDefaultBusinessSortId = If(homeBusiness Is Nothing, 0, homeBusiness.SortId),
                   .EmploymentDefaultDepartmentUID = employment.StammabteilungUID,
                   .EmploymentDefaultDepartmentColor = If(homeDepartment Is Nothing, 0, homeDepartment.Farbe),
                   .EmploymentDefaultDepartmentName = homeDepartment.Bezeichnung,
                   .EmploymentDefaultDepartmentSortId = If(homeDepartment Is Nothing, 0, homeDepartment.SortId),
                   .EmploymentDefaultWorkplaceUID = employment.StammarbeitsplatzUID}
    End Function
End Class
End Namespace
