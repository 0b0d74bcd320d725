Imports Lorvator.DataModels.HumanResources
Imports Models.Feeds

Namespace Feeds
    ''' <summary>
    ''' Read-only access to employments with the person and home business details that feeds
    ''' show. Each call creates and disposes its own context.
    ''' </summary>
    <RepositoryComponent>
    Public Class EmploymentsRepository
        Implements IEmploymentsRepository

        ''' <summary>
        ''' The factory is invoked once per query in GetEmployments, and that context is disposed
        ''' when the query ends, so nothing is kept between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        Public Function GetItem(id As Guid) As Employment Implements IEmploymentsRepository.GetItem
            ' The id filter runs in the database through GetEmployments, and the result is Nothing
            ' when no employment has that id.
            Return GetEmployments(Function(x) x.BeschäftigungUID = id).FirstOrDefault()
        End Function

        Public Function GetItems(ids As IEnumerable(Of Guid)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetItems
            ' A null id list gives an empty array instead of an exception, while an empty list
            ' still runs a query that returns an empty list.
            If ids Is Nothing Then Return New Employment() {}

            ' The ids are copied to a list once, so a lazy sequence is not enumerated again and
            ' the query captures a fixed set for its Contains test.
            Dim idList = ids.ToList
            Return GetEmployments(Function(x) idList.Contains(x.BeschäftigungUID))
        End Function

        ''' <summary>
        ''' Employments that are not cancelled and have not ended before today.
        ''' </summary>
        Public Function GetCurrentEmployments() As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetCurrentEmployments
            ' Today is read once and captured as a value, so every row is compared with the same
            ' date: an employment ending today still counts, and one with no end date always
            ' counts.
            Dim today = Date.Today
            Return GetEmployments(Function(x) Not x.Storno AndAlso (x.Bis Is Nothing OrElse x.Bis >= today))
        End Function

        Private Function GetEmployments(query As Linq.Expressions.Expression(Of Func(Of ADR_Beschäftigungen, Boolean))) As List(Of Employment)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' ToList runs the query while the context is still open. The two shortnames come
                ' from subqueries per row, so they are Nothing when the home business or home
                ' department row is missing.
                Return context.ADR_BeschäftigungenSet.Where(query).Select(Function(x) New Employment With {
                    .EmploymentUID = x.BeschäftigungUID,
                    .Color = x.Farbe,
                    .DefaultBusinessShortname = context.FST_BetriebeSet.Where(Function(b) b.BetriebUID = x.StammbetriebUID).Select(Function(b) b.Kürzel).FirstOrDefault(),
                    .DefaultDepartmentShortname = context.FST_AbteilungenSet.Where(Function(d) d.AbteilungUID = x.StammabteilungUID).Select(Function(d) d.Kürzel).FirstOrDefault(),
                    .Email = x.ADR.Email,
                    .FirstName = x.ADR.Vorname,
                    .LastName = x.ADR.Name,
                    .Nickname = x.ADR.Rufname,
                    .Shortname = x.ADR.Kürzel,
                    .Telefone = x.ADR.Telefon}).ToList
            End Using
        End Function

    End Class
End Namespace
