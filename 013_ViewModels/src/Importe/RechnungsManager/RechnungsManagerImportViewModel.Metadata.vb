' Gathers the lookup data an import view needs: booking accounts, booking states and money
' accounts, packed into one Metadata object. GetMetadata awaits three helpers one after another,
' and GetBookingStates reads its states from a data context made by _contextFactory.
Imports System.Data.Entity
Imports Models.Common

Namespace Importe.RechnungsManager
    Partial Public Class RechnungsManagerImportViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' The loads are awaited in sequence, not in parallel. An exception from any helper passes
        ''' up to the caller, which then gets no Metadata at all.
        ''' </summary>
        Private Async Function GetMetadata() As Task(Of Metadata)
            Dim result = New Metadata()
            result.BookingAccounts = Await GetAvailableBookingAccounts()
            result.BookingStates = Await GetBookingStates()
            result.MoneyAccounts = Await GetMoneyAccounts()

            Return result
        End Function

        ''' <summary>
        ''' The result is a list already read from the database, so callers can enumerate it after
        ''' the context is gone.
        ''' </summary>
        Private Async Function GetBookingStates() As Task(Of IEnumerable(Of State))
            ' This method creates a context for its own use and disposes it, rather than holding
            ' one in shared state.
            Using ctx = _contextFactory.Invoke()
                ' ToListAsync runs the query before Using disposes the context, so no deferred
                ' query outlives it. Only cashbook booking states without Storno are kept; Icon
                ' stays Nothing when SymbolUID is unset.
                Return Await ctx.StatuswerteSet _
                                .Where(Function(x) x.Typ = HumanResourcesEnums.StatuswerteTypen.KassenbuchBuchung AndAlso
                                                   Not x.Storno) _
                                .Select(Function(x) New With {x, .icon = If(x.SymbolUID Is Nothing, Nothing, x.Symbole.SymbolKlein)}) _
                                .Select(Function(x) _
                                            New State With {
                                            .Color = x.x.Farbe,
                                            .Icon = x.icon,
                                            .Name = x.x.Bezeichnung,
                                            .ShortName = x.x.Kürzel,
                                            .StateUID = x.x.StatusUID
                                            }).ToListAsync
            End Using
        End Function

    End Class

End Namespace
