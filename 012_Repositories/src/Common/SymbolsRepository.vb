' Provides symbol records to callers by combining rows from the entity context's SymboleSet with
' pending edits held in the inherited _added, _changed and _deleted collections. Reads create a
' fresh context from the factory and project rows into Symbol models. GetAll and GetSymbol then
' overlay the pending edits, so unsaved work is visible. SaveChanges writes the pending inserts,
' updates and deletes through one context and one SaveChanges call, then clears the pending
' collections.
Imports Lorvator.DataModels.HumanResources
Imports HR = Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports ExtensionMethods.Validation

Namespace Common
  Public Class SymbolsRepository
    Inherits RepositoryBase(Of Models.Common.Symbol)
    Implements Models.Common.ISymbolsRepository
    ''' <summary>
    ''' Invoked once per read or save, so each operation gets its own context, which the Using block
    ''' then disposes.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
      ' A missing factory is rejected here rather than failing later at the first read or save.
      If contextFactory Is Nothing Then
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If
      _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Add, Delete and MarkAsChanged only forward to the base class, exposing its pending-edit
    ''' tracking through the interface.
    ''' </summary>
    Public Overrides Sub Add(symbol As Models.Common.Symbol) Implements Models.Common.ISymbolsRepository.Add
      MyBase.Add(symbol)
    End Sub

    Public Overrides Sub Delete(symbol As Models.Common.Symbol) Implements Models.Common.ISymbolsRepository.Delete
      MyBase.Delete(symbol)
    End Sub

    Public Overrides Sub MarkAsChanged(symbol As Models.Common.Symbol) Implements Models.Common.ISymbolsRepository.MarkAsChanged
      MyBase.MarkAsChanged(symbol)
    End Sub

    ''' <summary>
    ''' Gets all symbols.
    ''' (fetches also those that are unsaved!)
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAll() As IList(Of Models.Common.Symbol) Implements Models.Common.ISymbolsRepository.GetAll
      ' Start from every stored row, then overlay pending edits. For example, stored A and B, with
      ' A changed, B deleted and C added, gives A (the edited copy) and C.
      Dim result As List(Of Models.Common.Symbol) = GetSymbols(Function(x) True)

      If (_changed.Count > 0) OrElse (_deleted.Count > 0) Then
        ' Changed ids are removed too, so the stored copy does not appear alongside the edited one
        ' appended below.
        Dim removedIds As New HashSet(Of Guid)(_changed.Select(Function(x) x.SymbolUID).Union(_deleted.Select(Function(x) x.SymbolUID)))
        result.RemoveAll(Function(x) removedIds.Contains(x.SymbolUID))
      End If
            If (_changed.Count > 0) OrElse (_added.Count > 0) Then
                result.AddRange(_changed)
                result.AddRange(_added)
            End If

      Return result
    End Function

    Public Function GetSymbol(id As Guid) As Models.Common.Symbol Implements Models.Common.ISymbolsRepository.GetSymbol
      ' Lookup order is added, then changed, then the database, so the newest in-memory state
      ' wins; an id pending deletion returns Nothing instead of its stored row.
      Dim result = (From symbol In _added Where (symbol.SymbolUID = id)).FirstOrDefault
      If (result Is Nothing) Then
        result = (From symbol In _changed Where (symbol.SymbolUID = id)).FirstOrDefault
      End If
      If (result Is Nothing) AndAlso Not _deleted.Any(Function(x) x.SymbolUID = id) Then
        result = GetSymbols(Function(x) (x.SymbolUID = id)).FirstOrDefault
      End If

      Return result
    End Function

    ''' <summary>
    ''' Loads symbols.
    ''' </summary>
    ''' <param name="query">the predicate</param>
    Public Function GetSymbols(query As Expression(Of Func(Of HR.Symbole, Boolean))) As List(Of Models.Common.Symbol)
      ' The context goes through SetAsReadOnly before the load; rows are only projected into
      ' models here, never written back.
      Using context As Entities = _contextFactory.Invoke
        context.SetAsReadOnly

        Return GetSymbols(context, query)
      End Using
    End Function

    ''' <summary>
    ''' Overload for callers that already hold a context. The predicate is an expression, so the
    ''' filter runs in the store query, and each row's name and four symbol sizes are copied into a
    ''' new model.
    ''' </summary>
    Public Function GetSymbols(context As Entities,
                                             query As Expression(Of Func(Of HR.Symbole, Boolean))
                                           ) As List(Of Models.Common.Symbol)
      Return (From row In
                  context.SymboleSet.Where(query)
              Select New Models.Common.Symbol With {.Name = row.Bezeichnung,
                                                    .SymbolLarge = row.SymbolGroß,
                                                    .SymbolExtraLarge = row.SymbolSehrGroß,
                                                    .SymbolMedium = row.SymbolMittel,
                                                    .SymbolSmall = row.SymbolKlein,
                                                    .SymbolUID = row.SymbolUID
                                                   }).ToList
    End Function

    Public Overrides Sub ClearChanges() Implements Models.Common.ISymbolsRepository.ClearChanges
      MyBase.ClearChanges()
    End Sub

    ''' <summary>
    ''' Saves all changes.
    ''' </summary>
    Public Overloads Sub SaveChanges() Implements Models.Common.ISymbolsRepository.SaveChanges
      ' With nothing pending, no context or connection is created.
      If (_added.Count = 0) AndAlso (_deleted.Count = 0) AndAlso (_changed.Count = 0) Then
        Return
      End If

      Using context As Entities = _contextFactory.Invoke
        ' The connection is opened explicitly, so the loads inside SaveChanged and SaveDeleted and
        ' the final write share one open connection.
        context.Database.Connection.Open()

        If (_added.Count > 0) Then
          SaveNew(context)
        End If
        If (_changed.Count > 0) Then
          SaveChanged(context)
        End If
        If (_deleted.Count > 0) Then
          SaveDeleted(context)
        End If

        ' All inserts, updates and deletes are submitted together; if this throws, ClearChanges is
        ' skipped and the pending edits remain for a retry.
        context.SaveChanges()

        ClearChanges()
      End Using
    End Sub

    Private Sub SaveChanged(context As Entities)
      Dim changedIds = _changed.Select(Function(x) x.SymbolUID)
      ' Load the tracked rows for all changed ids in one query, keyed by id; editing their
      ' properties is what lets the context detect the update.
      Dim deps = (From x In context.SymboleSet
                    Where (changedIds.Contains(x.SymbolUID))
                    ).ToDictionary(Function(x) x.SymbolUID, Function(x) x)
      ' ist das eleganter so oder eher unleserlich???

      Dim row As HR.Symbole = Nothing
      For Each symbol In _changed
        ' A changed symbol with no stored row is skipped; SymbolUID itself is never copied, since
        ' it is the lookup key.
        If deps.TryGetValue(symbol.SymbolUID, row) Then
          row.Bezeichnung = symbol.Name
          row.SymbolGroß = symbol.SymbolLarge
          row.SymbolKlein = symbol.SymbolSmall
          row.SymbolMittel = symbol.SymbolMedium
          row.SymbolSehrGroß = symbol.SymbolExtraLarge
        End If
      Next
    End Sub

    Private Sub SaveDeleted(context As Entities)
      Dim deletedIds = _deleted.Select(Function(x) x.SymbolUID)

      ' Rows must be loaded into the context before RemoveRange can mark them; ids without a
      ' stored row are ignored.
      context.SymboleSet.RemoveRange(
        (From x In context.SymboleSet
           Where (deletedIds.Contains(x.SymbolUID))
           ).ToList
      )
    End Sub

    ''' <summary>
    ''' Builds a new entity for each added model and keeps its SymbolUID, so the id callers already
    ''' hold stays valid after saving.
    ''' </summary>
    Private Sub SaveNew(context As Entities)
      ' PERFORMANCE: use AddRange instead of Add
      context.SymboleSet.AddRange(
        _added.Select(Function(symbol) New HR.Symbole With {.Bezeichnung = symbol.Name,
                                                            .SymbolGroß = symbol.SymbolLarge,
                                                            .SymbolKlein = symbol.SymbolSmall,
                                                            .SymbolMittel = symbol.SymbolMedium,
                                                            .SymbolSehrGroß = symbol.SymbolExtraLarge,
                                                            .SymbolUID = symbol.SymbolUID
                                       })
            )
    End Sub

    ''' <summary>
    ''' Lightweight id-and-icon pair returned by GetSymbolsData.
    ''' </summary>
    Public Class SymbolData
      Public Property Id As Guid
      Public Property Icon As Byte()
    End Class

    ''' <summary>
    ''' Shared so callers can use their own context. Only the small symbol is fetched as Icon, and
    ''' an empty id list gives an empty dictionary.
    ''' </summary>
    Public Shared Function GetSymbolsData(context As Entities, symbolIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, SymbolData)
      Return (
          From symbol In context.SymboleSet
                  Where symbolIds.Contains(symbol.SymbolUID)
                  Select New SymbolData With {
                    .Icon = symbol.SymbolKlein,
                    .Id = symbol.SymbolUID
                  }
          ).ToDictionary(Function(k) k.Id, Function(v) v)
    End Function

  End Class

End Namespace
