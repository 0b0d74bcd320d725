' PlansUnitOfWork builds nine repositories from one context factory and exposes them through
' IPlansUnitOfWork. FreePlans and Planning receive the same PlansRepository instance as the Plans
' property, so all three share its pending changes. SaveChanges creates one context and lets the
' plans and day-info repositories write their pending changes into it. It then commits once and
' resets their pending state.
Imports Models.Plans
Imports Repositories.Assignments
Imports Repositories.Plans.DayInfos
Imports Repositories.Plans.Planning
Imports Lorvator.DataModels.HumanResources

Namespace Plans

	Public Class PlansUnitOfWork
		Implements IPlansUnitOfWork

		Private ReadOnly _activities As ActivitiesRepository
		Private ReadOnly _businesses As BusinessesRepository
		Private ReadOnly _departments As DepartmentsRepository
		Private ReadOnly _plans As PlansRepository
		Private ReadOnly _templates As TemplatesRepository
		Private ReadOnly _workplaces As WorkplacesRepository
		Private ReadOnly _freePlans As FreePlansRepository
		Private ReadOnly _dayInfos As DayInfoRepository
		Private ReadOnly _planning As PlanningRepository
		''' <summary>
		''' Kept for SaveChanges, which creates a fresh context on every call and disposes it
		''' afterwards.
		''' </summary>
		Private ReadOnly _contextFactory As Func(Of Entities)

		Public ReadOnly Property Activities As Models.Assignment.IActivitiesRepository Implements IPlansUnitOfWork.Activities
			Get
				Return _activities
			End Get
		End Property

		Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements IPlansUnitOfWork.Businesses
			Get
				Return _businesses
			End Get
		End Property

		Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements IPlansUnitOfWork.Departments
			Get
				Return _departments
			End Get
		End Property

		Public ReadOnly Property Plans As IPlansRepository Implements IPlansUnitOfWork.Plans
			Get
				Return _plans
			End Get
		End Property

		Public ReadOnly Property Templates As ITemplatesRepository Implements IPlansUnitOfWork.Templates
			Get
				Return _templates
			End Get
		End Property

		Public ReadOnly Property Workplaces As Models.Assignment.IWorkplacesRepository Implements IPlansUnitOfWork.Workplaces
			Get
				Return _workplaces
			End Get
		End Property

		Public ReadOnly Property FreePlans As IFreePlansRepository Implements IPlansUnitOfWork.FreePlans
			Get
				Return _freePlans
			End Get
		End Property

		Public ReadOnly Property DayInfos As Models.Plans.DayInfos.IDayInfoRepository Implements IPlansUnitOfWork.DayInfos
			Get
				Return _dayInfos
			End Get
		End Property

		Public ReadOnly Property Planning As Models.Plans.Planning.IPlanningRepository Implements IPlansUnitOfWork.Planning
			Get
				Return _planning
			End Get
		End Property

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then _
				Throw New ArgumentNullException(NameOf(contextFactory))
			_contextFactory = contextFactory
			_activities = New ActivitiesRepository(contextFactory)
			_businesses = New BusinessesRepository(contextFactory)
			_departments = New DepartmentsRepository(contextFactory)
			_plans = New PlansRepository(contextFactory)
			_templates = New TemplatesRepository(contextFactory)
			_workplaces = New WorkplacesRepository(contextFactory)
			' Passing the existing _plans instance, not a new one, means free plans see exactly
			' the pending plan changes that SaveChanges will later write.
			_freePlans = New FreePlansRepository(contextFactory, _plans)
			_dayInfos = New DayInfoRepository(contextFactory)
			_planning = New PlanningRepository(contextFactory, _plans)
		End Sub

		''' <summary>
		''' Only these two repositories are reset, and they are also the only ones SaveChanges asks
		''' to write into the context.
		''' </summary>
		Public Sub ClearChanges() Implements IPlansUnitOfWork.ClearChanges
			_plans.ClearChanges()
			_dayInfos.ClearChanges()
		End Sub

		Public Sub SaveChanges() Implements IPlansUnitOfWork.SaveChanges
			Using context = _contextFactory()
				' Opening the connection by hand keeps one connection open for both repository
				' writes and the commit, until the context is disposed.
				context.Database.Connection.Open()
				_plans.SaveChanges(context)
				_dayInfos.SaveChanges(context)
				' Everything is committed in this one call. If it throws, ClearChanges below is
				' skipped, so the pending changes stay available for another attempt.
				context.SaveChanges()
				' Pending changes are dropped only after a successful commit, so the same changes
				' cannot be written twice.
				ClearChanges()
			End Using
		End Sub

	End Class

End Namespace
