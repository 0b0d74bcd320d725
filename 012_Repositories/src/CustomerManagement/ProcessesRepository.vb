Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Repositories.ModelExtensions

Namespace CustomerManagement
    Partial Public Class ProcessesRepository
        Implements IProcessesRepository

        ''' <summary>
        ''' Holds the factory rather than a context, so each public method creates its own context
        ''' and disposes it when the call ends.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejecting a missing factory here means the Get methods can call it without checking.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

#Region "Get"

        Public Function GetProcess(id As Guid) As CustomerProcess Implements IProcessesRepository.GetProcess
            Using context = _contextFactory()
                ' The result is read inside the Using block, so it exists before the context is
                ' disposed. Returns Nothing when no process has this id.
                Return GetProcesses(context).FirstOrDefault(Function(x) x.ProcessUID = id)
            End Using
        End Function

        ''' <summary>
        ''' Each process is kept when its CustomerUID is in customerIds, so an empty list gives an
        ''' empty result.
        ''' </summary>
        Public Function GetProcesses(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerProcess) Implements IProcessesRepository.GetProcesses
            ' A null list yields an empty result instead of an exception.
            If customerIds Is Nothing Then Return Array.Empty(Of CustomerProcess)()

            Using context = _contextFactory()
                ' ToList runs the query before the context is disposed.
                Return GetProcesses(context) _
                        .Where(Function(x) customerIds.Contains(x.CustomerUID)) _
                        .ToList()
            End Using
        End Function

        ''' <summary>
        ''' Returns a query that has not run yet and is tied to the given context, so callers must
        ''' read it before disposing that context.
        ''' </summary>
        Private Function GetProcesses(context As Entities) As IQueryable(Of CustomerProcess)
            Return From x In context.VorgängeSet
                   Let positions = x.Vorgangspositionen.Where(Function(p) p.Zeilentyp = HumanResourcesEnums.VorgangspositionZeilentypen.Position)
                   Select New CustomerProcess With {
                       .ProcessUID = x.VorgangUID,
                       .CustomerUID = x.KundeUID,
                       .Day = x.Datum,
                       .PaidAt = x.BezahltAm,
                       .Title = x.Titel,
                       .Type = CType(x.Typ, HumanResourcesEnums.Vorgangstypen),
                       .StateIcon = x.Statuswerte.Symbole.SymbolKlein,
                       .TotalPositions = positions.Count(),
                       .TotalPrice = If(positions.Sum(Function(p) CType(p.Gesamt, Decimal?)), 0D),
                       .TotalDiscount = If(positions.Sum(Function(p) CType(p.Rabattbetrag, Decimal?)), 0D)}
        End Function

#End Region

    End Class
End Namespace
