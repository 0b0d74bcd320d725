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

			Me._contextFactory = contextFactory
		End Sub

		Private _contextFactory As Func(Of Entities)

		Public Function GetItem(id As Guid) As Plan Implements IPlansRepository.GetPlan, IGenericReadOnlyRepository(Of Plan, Guid).GetItem
			' Each call opens and disposes its own context; returns Nothing when no plan has this
			' id.
			Using context As Entities = Me._contextFactory()
				Return _
					GetPlans(context).
					FirstOrDefault(Function(x) x.PlanUID = id)
			End Using
		End Function

		Public Function GetItems(query As IQuery(Of Plan)) As IEnumerable(Of Plan) Implements IPlansRepository.GetPlans, IGenericReadOnlyRepository(Of Plan, Guid).GetItems
			Using context As Entities = Me._contextFactory()
				context.SetAsReadOnly()
				' ToList runs the filter before the context is disposed.
				Return _
					GetPlans(context).
					Select(Function(plan) plan).
					Where(query.AsExpression()).
					ToList()
			End Using
		End Function

	End Class

End Namespace
