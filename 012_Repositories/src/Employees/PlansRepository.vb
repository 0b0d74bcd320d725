Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Employees
Imports Models.Repositories

Namespace Employees

	Partial Public Class PlansRepository : Implements IGenericReadOnlyRepository(Of Plan, Guid), IPlansRepository

		''' <summary>
		''' Throws ArgumentNullException on a null factory, so the methods below can call it without
		''' checking.
		''' </summary>
		Public Sub New(contextFactory As Func(Of Entities))

			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			' The factory is only stored here, and no context is created until a read method runs,
			' so each call gets its own.
			Me._contextFactory = contextFactory
		End Sub

		''' <summary>
		''' Set once in the constructor; both read methods invoke it to get the context they wrap in
		''' Using.
		''' </summary>
		Private _contextFactory As Func(Of Entities)

		''' <summary>
		''' One method implements both the generic repository lookup and the plan-specific one, so
		''' both interfaces return the same projected Plan for an id.
		''' </summary>
		Public Function GetItem(id As Guid) As Plan Implements IPlansRepository.GetPlan, IGenericReadOnlyRepository(Of Plan, Guid).GetItem
			' Each call opens and disposes its own context; returns Nothing when no plan has this
			' id.
			Using context As Entities = Me._contextFactory()
				' FirstOrDefault is composed onto the IQueryable from GetPlans, so the id filter
				' becomes part of the joined query rather than running over loaded rows; a plan
				' dropped by the joins is not found either.
				Return _
					GetPlans(context).
					FirstOrDefault(Function(x) x.PlanUID = id)
			End Using
		End Function

		''' <summary>
		''' The caller's expression is applied after the projection, so it filters on Plan
		''' properties such as Day or BusinessUID rather than on stored columns, and it is sent to
		''' the database with the rest of the query.
		''' </summary>
		Public Function GetItems(query As IQuery(Of Plan)) As IEnumerable(Of Plan) Implements IPlansRepository.GetPlans, IGenericReadOnlyRepository(Of Plan, Guid).GetItems
			Using context As Entities = Me._contextFactory()
				' Called on the fresh context before any query is built, so it is in place before
				' the read runs.
				context.SetAsReadOnly()
				' ToList runs the filter before the context is disposed.
				Return _
					GetPlans(context).
					Select(Function(plan) plan).
					Where(query.AsExpression()).
					ToList()
			End Using
		End Function

		''' <summary>
		''' The stored plans of employments with their employee, sort group, business, department,
		''' workplace and activity.
		''' </summary>
		Private Shared Function GetPlans(context As Entities) As IQueryable(Of Plan)
			' Every Join is an inner join, so a plan appears only when its employment, employee,
			' workplace, business, department and activity rows all exist, and business and
			' department are reached through the workplace, not the plan. The sort group alone is
			' a left join through Group Join and DefaultIfEmpty, so a plan whose employment has no
			' matching sort group still appears, with EmploymentSortGroup 0. Nullable Pause,
			' Kosten, Grundlohn and Stunden also become 0, so a plan with no stored hours gets
			' Hours 0.
			Return From plan In context.PläneSet
			       Join employment In context.ADR_BeschäftigungenSet On plan.BeschäftigungUID Equals employment.BeschäftigungUID
			       Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
			       Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
			       Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
			       Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
			       Join activity In context.FST_TätigkeitenSet On plan.TätigkeitUID Equals activity.TätigkeitUID
			       Group Join sortGroup In context.FST_MitarbeiterSortiergruppenSet On employment.MitarbeiterSortiergruppeUID Equals sortGroup.MitarbeiterSortiergruppeUID Into sortGroups = Group
			       From sortGroup In sortGroups.DefaultIfEmpty()
			       Select New Plan With {
				       .PlanUID = plan.PlanUID,
				       .EventUID = plan.VeranstaltungUID,
				       .HappeningUID = plan.HappeningUID,
				       .ShiftUID = plan.SchichtUID,
				       .TimeTypeUID = plan.ZeittypUID,
				       .EmploymentUID = employment.BeschäftigungUID,
				       .EmploymentName = employee.Rufname,
				       .EmploymentId = employee.Suchcode,
				       .EmploymentState = CType(employment.Status, HumanResourcesEnums.Beschäftigungsstatus),
				       .EmploymentCategory = CType(employment.Mitarbeiterkategorie, HumanResourcesEnums.MitarbeiterKategorie),
				       .EmploymentSortGroup = If(sortGroup Is Nothing, 0, sortGroup.SortId),
				       .EmploymentSortGroupName = sortGroup.Bezeichnung,
				       .EmploymentPrefix = employee.SuchcodePräfix,
				       .Break = If(plan.Pause, 0),
				       .CostsFactor = If(plan.Kosten, 0),
				       .WageFactor = If(plan.Grundlohn, 0),
				       .Day = plan.Buchungsdatum,
				       .Hours = If(plan.Stunden, 0),
				       .Note = plan.Notiz,
				       .PlanEnd = plan.Bis,
				       .PlanStart = plan.Von,
				       .State = CType(plan.Planstatus, HumanResourcesEnums.PlanStatus),
				       .ActivityUID = activity.TätigkeitUID,
				       .ActivityColor = activity.Farbe,
				       .ActivityShortname = activity.Kürzel,
				       .ActivityName = activity.Bezeichnung,
				       .ActivityId = activity.TätigkeitId,
				       .BusinessUID = business.BetriebUID,
				       .BusinessColor = business.Farbe,
				       .BusinessShortname = business.Kürzel,
				       .BusinessName = business.Bezeichnung,
				       .DepartmentUID = department.AbteilungUID,
				       .DepartmentColor = department.Farbe,
				       .DepartmentShortname = department.Kürzel,
				       .DepartmentName = department.Bezeichnung,
				       .DepartmentId = department.AbteilungId,
				       .WorkplaceUID = workplace.ArbeitsplatzUID,
				       .WorkplaceColor = workplace.Farbe,
				       .WorkplaceShortname = workplace.Kürzel,
				       .WorkplaceName = workplace.Bezeichnung,
				       .WorkplaceId = workplace.ArbeitsplatzId}
		End Function

	End Class

End Namespace
