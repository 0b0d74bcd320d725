Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement.ProcessList
Imports Models.Repositories

Namespace CustomerManagement
    ''' <summary>
    ''' Reads the processes (offers, orders, deliveries, bills, discounts) of the customers that the
    ''' given businesses and departments may see, with their customer's name and their state. A
    ''' process's id is its prefix, number and suffix.
    ''' </summary>
    <RepositoryComponent>
    Public Class ProcessListRepository
        Implements IProcessListRepository

        ''' <summary>
        ''' Each call opens its own context from this factory.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Supplies the ids of the customers that the businesses and departments may see.
        ''' </summary>
        Private ReadOnly _visibilities As CustomerVisibilitiesRepository

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
            _visibilities = New CustomerVisibilitiesRepository(contextFactory)
        End Sub

        Public Function GetProcess(processId As Guid) As Process Implements IProcessListRepository.GetProcess
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Looks the process up by id without any visibility check. An unknown id gives
                ' Nothing.
                Return GetProcesses(context).FirstOrDefault(Function(x) x.ProcessUID = processId)
            End Using
        End Function

        Public Function GetProcesses(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), query As IQuery(Of Process)) As IEnumerable(Of Process) Implements IProcessListRepository.GetProcesses
            ' Visible ids are read first into a list. Nothing for businesses or departments
            ' becomes an empty set.
            Dim visible = _visibilities.GetVisibleCustomerIds(If(businesses, {}), If(departments, {})).ToList()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Both Where clauses, the visibility filter and the caller's query expression, run
                ' in the database. ToList reads the rows before the context is disposed.
                Return GetProcesses(context).Where(Function(x) visible.Contains(x.CustomerUID)).Where(query.AsExpression()).ToList()
            End Using
        End Function

        Private Function GetProcesses(context As Entities) As IQueryable(Of Process)
            ' Returns a query, not rows, so callers can filter it first. For ProcessId, prefix
            ' "AN-", number 42 and no suffix give "AN-42"; a missing prefix or suffix adds
            ' nothing. Customer name, state name and state icon come through the row's navigation
            ' properties in the same query.
            Return From x In context.VorgängeSet
                   Select New Process With {
                       .ProcessUID = x.VorgangUID,
                       .ProcessId = If(x.IdPräfix, "") & x.VorgangsNr.ToString() & If(x.IdSuffix, ""),
                       .CustomerUID = x.KundeUID,
                       .CustomerName = x.Kunden.Bezeichnung,
                       .Day = x.Datum,
                       .PaidAt = x.BezahltAm,
                       .Type = CType(x.Typ, Vorgangstypen),
                       .StateName = x.Statuswerte.Bezeichnung,
                       .StateIcon = x.Statuswerte.Symbole.SymbolKlein}
        End Function
    End Class
End Namespace
