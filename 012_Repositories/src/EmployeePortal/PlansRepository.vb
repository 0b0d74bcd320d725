' Serves read-only Plan records, each built from a stored plan joined with its workplace,
' business, department and activity names. Every public call invokes the factory for a new
' context, builds the query through GetPlans, and runs it before the context is disposed.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal
    Partial Public Class PlansRepository
        Implements IGenericReadOnlyRepository(Of Plan, Guid)

#Region " Constructors "
        ''' <summary>
        ''' Invoked once per public call, so no context is shared between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejecting Nothing here makes construction fail, instead of the first read.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub
#End Region

#Region " IGenericReadOnlyRepository(Of Plan, Guid) "
        Public Function GetItem(id As System.Guid) As Plan Implements IGenericReadOnlyRepository(Of Plan, System.Guid).GetItem
            Using context = _contextFactory.Invoke
                ' FirstOrDefault runs the query inside the Using block; with no matching PlanUID
                ' it returns Nothing.
                Return GetPlans(context).FirstOrDefault(Function(x) x.PlanUID = id)
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of Plan)) As IEnumerable(Of Plan) Implements IGenericReadOnlyRepository(Of Plan, System.Guid).GetItems
            If query Is Nothing Then
                Throw New ArgumentNullException("query")
            End If
            Using context = _contextFactory.Invoke
                ' ToList runs the query while the context is open; without it, the caller would
                ' enumerate the query after the context is disposed. The query's expression goes
                ' into the store query, so the provider must be able to translate it.
                Return GetPlans(context).Where(query.AsExpression).ToList
            End Using
        End Function
#End Region

        ''' <summary>
        ''' The stored plans with the names of their activity, business, department and workplace.
        ''' </summary>
        Private Shared Function GetPlans(context As Entities) As IQueryable(Of Plan)
            ' These are inner joins, so a plan lacking a matching workplace, business, department
            ' or activity row is never returned.
            Return From plan In context.PläneSet
                   Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                   Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
                   Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                   Join activity In context.FST_TätigkeitenSet On plan.TätigkeitUID Equals activity.TätigkeitUID
                   Select New Plan With {
                       .PlanUID = plan.PlanUID,
                       .Day = plan.Buchungsdatum,
                       .EmploymentUID = plan.BeschäftigungUID,
                       .PlanEnd = plan.Bis,
                       .PlanStart = plan.Von,
                       .ActivityColor = activity.Farbe,
                       .ActivityName = activity.Bezeichnung,
                       .BusinessName = business.Bezeichnung,
                       .DepartmentName = department.Bezeichnung,
                       .WorkplaceName = workplace.Bezeichnung}
        End Function

    End Class
End Namespace
