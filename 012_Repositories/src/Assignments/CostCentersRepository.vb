Imports System.Threading.Tasks
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment

Namespace Assignments

    Public Class CostCentersRepository
        Implements ICostCentersRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Async Function GetCostCentersAsync(ByVal businesses As IEnumerable(Of System.Guid)) As Task(Of IList(Of CostCenter)) _
            Implements ICostCentersRepository.GetCostCentersAsync

            ' Matches cost centers linked to the empty business id or to any of the given
            ' businesses, so an empty list still returns the first kind. It is kept as an
            ' expression so Entity Framework can turn it into SQL; Contains rather than Intersect,
            ' which MySQL's EF provider does not translate.
            Dim query As Expression(Of Func(Of FST_Kostenstellen, Boolean)) =
                Function(x) x.FST_Betriebe.Select(Function(y) y.BetriebUID).Contains(Guid.Empty) OrElse
                    x.FST_Betriebe.Select(Function(y) y.BetriebUID).Any(Function(id) businesses.Contains(id))

            Return Await GetCostCentersAsync(query)
        End Function

        Private Async Function GetCostCentersAsync(ByVal query As Expression(Of Func(Of FST_Kostenstellen, Boolean))) _
            As Task(Of List(Of CostCenter))
            ' Each call gets its own context, which is disposed only after the awaited query has
            ' loaded the whole list.
            Using context = _contextFactory()
                Return Await GetCostCentersAsync(context, query).ConfigureAwait(False)
            End Using
        End Function

        Private Shared Async Function GetCostCentersAsync(context As Entities,
                                                   query As Expression(Of Func(Of FST_Kostenstellen, Boolean))) _
            As Task(Of List(Of CostCenter))

            Return Await context.FST_KostenstellenSet.Where(query).
                Select(Function(cc) New CostCenter() With {
                    .Id = cc.KostenstelleUID,
                    .Name = cc.Bezeichnung,
                    .BusinessIds = cc.FST_Betriebe.Select(Function(x) x.BetriebUID)
                }).ToListAsync().ConfigureAwait(False)
        End Function
    End Class

End Namespace
