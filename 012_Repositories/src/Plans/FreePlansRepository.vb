' Returns plans whose EmploymentId is Guid.Empty within a date range, and plans from an optional
' local storage take precedence over database rows with the same PlanId. Local storage receives
' the same predicate that is sent to the database, where it is combined with an exclusion of the
' local ids. The two results are then united.
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models.Plans

Namespace Plans
    Public Class FreePlansRepository
        Implements IFreePlansRepository

#Region "Fields"

        Private _contextFactory As Func(Of Entities)
        Private _localPlanStorage As IPlansLocalStorage
#End Region


#Region "ctor"

        Public Sub New(contextFactory As Func(Of Entities), localStorage As IPlansLocalStorage)
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
            _localPlanStorage = localStorage
        End Sub

#End Region


        Public Function GetFreePlans(intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Plan) Implements IFreePlansRepository.GetFreePlans
            Using context = _contextFactory.Invoke.SetAsReadOnly()
                context.Database.Connection.Open()

                Dim localQuery = GetQuery(intervalStart, intervalEnd)
                ' A missing storage, or one that returns Nothing, counts as having no local plans.
                Dim localPlans As IList(Of Plan) = If(_localPlanStorage?.GetLocalPlans(localQuery), New List(Of Plan))

                Dim localPlanIds = localPlans.Select(Function(s) s.PlanId)
                ' Local plan P1 hides database row P1 while row P2 is still returned, so no plan
                ' appears twice.
                Dim freeQuery As Expression(Of Func(Of Plan, Boolean)) = Function(s) Not localPlanIds.Contains(s.PlanId)

                Return context.GetDbPlans(freeQuery.AndAlso(localQuery)).Union(localPlans)
            End Using
        End Function

        Private Function GetQuery(intervalStart As Date, intervalEnd As Date) As Expression(Of Func(Of Plan, Boolean))
            Return Function(s) s.EmploymentId = Guid.Empty AndAlso
                               s.Day >= intervalStart AndAlso
                               s.Day <= intervalEnd
        End Function
    End Class
End Namespace
