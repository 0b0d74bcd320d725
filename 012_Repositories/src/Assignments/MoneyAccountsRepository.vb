' Reads money accounts through a fresh context from the injected factory and returns them as
' MoneyAccount models, with nothing cached or tracked between calls. Each call filters rows by
' business, department, visibility and validity day, then materializes the result before the
' context is disposed.
Imports Lorvator.DataModels
Imports Models
Imports Models.Assignment
Imports Models.Repositories

Namespace Assignments
    Public Class MoneyAccountsRepository
        Implements IMoneyAccountsRepository
        ' Fields
        Private _contextFactory As Func(Of HumanResources.Entities)

        ' Constructors
        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            ' The factory is required up front, since each query invokes it to get a new context.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            Me._contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' The money accounts of the businesses and departments (an empty id counts for all) up to
        ''' the visibility level, valid on forDay where one is given.
        ''' </summary>
        Public Function GetMoneyAccounts(forDay As Date?, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), visibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel) As IEnumerable(Of MoneyAccount) Implements IMoneyAccountsRepository.GetMoneyAccounts
            ' Nothing counts as an empty list, so then only rows with an empty business id match.
            Dim businessIds = If(businesses, {}).ToList()
            Dim departmentIds = If(departments, {}).ToList()
            ' Compared as an integer: for level 2, rows with levels 0, 1 and 2 pass.
            Dim level = CInt(visibilityLevel)
            Using context = Me._contextFactory.Invoke()
                ' Validity bounds are inclusive and a missing bound is open, so a row valid until
                ' the day before forDay is dropped. ToList runs the query before the context is
                ' disposed, and Icon is Nothing when no symbol row matches.
                Return (From x In context.GeldkontenSet
                        Where (x.BetriebUID = Guid.Empty OrElse businessIds.Contains(x.BetriebUID)) AndAlso
                              (x.AbteilungUID = Guid.Empty OrElse departmentIds.Contains(x.AbteilungUID)) AndAlso
                              x.Sichtbarkeitslevel <= level AndAlso
                              (forDay Is Nothing OrElse ((x.GültigAb Is Nothing OrElse x.GültigAb <= forDay) AndAlso (x.GültigBis Is Nothing OrElse x.GültigBis >= forDay)))
                        Select New MoneyAccount With {
                            .AccountUID = x.GeldkontoUID,
                            .AccountNumber = x.FiBuKonto,
                            .Color = x.Farbe,
                            .Icon = context.SymboleSet.Where(Function(s) s.SymbolUID = x.SymbolUID).Select(Function(s) s.SymbolKlein).FirstOrDefault(),
                            .Name = x.Bezeichnung,
                            .Shortname = x.Kürzel}).ToList()
            End Using
        End Function
    End Class
End Namespace
