Imports Lorvator.DataModels.HumanResources

Namespace Assignments
''' <summary>
''' Reads businesses (FST_Betriebe) as Business models. Each call opens its own context from the
''' factory and disposes it before returning.
''' </summary>
<RepositoryComponent()>
Public Class BusinessesRepository
    Implements Models.Assignment.IBusinessesRepository

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Guid.Empty in the list means "all businesses" only when IfContainsAllItemLoadAll is set.
    ''' </summary>
    Public Function GetBusinesses(businessIds As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Models.Assignment.Business) Implements Models.Assignment.IBusinessesRepository.GetBusinesses
        ' No ids gives an empty array, not Nothing, so callers can enumerate the result directly.
        If businessIds Is Nothing Then Return New Models.Assignment.Business() {}
        ' Example: ids {Guid.Empty, X} with the flag set returns every business, still honouring
        ' deleted. Without the flag, Guid.Empty is just one more id to match.
        If IfContainsAllItemLoadAll AndAlso businessIds.Contains(Guid.Empty) Then Return GetAllBusinesses(deleted)

        ' Copied to a list so the id set is fixed before it goes into the query expression.
        Dim ids = businessIds.ToList
        ' deleted = True also returns cancelled rows (Storno). False keeps only rows with Storno =
        ' False.
        Return LoadBusinesses(Function(x) ids.Contains(x.BetriebUID) AndAlso (deleted OrElse x.Storno = False))
    End Function

    Public Function GetAllBusinesses(Optional deleted As Boolean = False) As IEnumerable(Of Models.Assignment.Business) Implements Models.Assignment.IBusinessesRepository.GetAllBusinesses
        Return LoadBusinesses(Function(x) deleted OrElse x.Storno = False)
    End Function

    Private Function LoadBusinesses(filter As Linq.Expressions.Expression(Of Func(Of FST_Betriebe, Boolean))) As List(Of Models.Assignment.Business)
        Using db = _contextFactory.Invoke()
            db.SetAsReadOnly()

            ' The filter and the sort run in the database. ToList ends the query there, so the
            ' Select, including its enum cast of TageswechselTyp, runs in memory. The list is also
            ' complete before the context is disposed.
            Return db.FST_BetriebeSet.Where(filter).OrderBy(Function(x) x.SortId).ToList.
                Select(Function(x) New Models.Assignment.Business With {
                    .BusinessUID = x.BetriebUID,
                    .Color = x.Farbe,
                    .DayChangeTime = x.Tageswechsel,
                    .DayChangeType = CType(x.TageswechselTyp, HumanResourcesEnums.Tageswechseltypen),
                    .Name = x.Bezeichnung,
                    .ShortName = x.Kürzel,
                    .SortId = x.SortId}).ToList
        End Using
    End Function

End Class
End Namespace
