Imports System.Data.Entity
Imports ViewModels.Extensions
Imports Helpers
Imports HRM = Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.TaskManagement
Imports Models.Enums

Namespace TaskManagement

Partial Public Class EditTaskViewModel
    Inherits ViewModelBase
    Implements IDisposable

#Region "Methods"

    Private Async Function GetStates(context As HRM.Entities) As Task(Of List(Of NameValuePair(Of Guid)))
        ' Rows without a SymbolUID get no image. Equal SortId values fall back to ordering by
        ' Bezeichnung.
        Dim statuses = Await (From x In context.StatuswerteSet
            Let symbol = If(x.SymbolUID Is Nothing, Nothing, x.Symbole.SymbolKlein)
            Where x.Typ = 1
            Order By x.SortId, x.Bezeichnung
            Select New NameValuePair(Of Guid) With {
                .Name = x.Bezeichnung, .Image = symbol, .Value = x.StatusUID
                }).ToListAsync

        ' Added after the query so the Guid.Empty "Keiner" choice always comes first, ahead of the
        ' sorted rows.
        statuses.Insert(0, New NameValuePair(Of Guid)("Keiner", Guid.Empty))

        Return statuses
    End Function

    Private Async Function GetTypes(context As HRM.Entities) As Task(Of List(Of NameValuePair(Of Guid)))
        ' Storno types are excluded. There is no Order By, so the row order is whatever the
        ' database returns.
        Dim types = Await (From x As HRM.Typen In context.TypenSet
            Let symbol = If(x.SymbolUID Is Nothing, Nothing, x.Symbole.SymbolKlein)
            Where Not x.Storno AndAlso x.Typ = _typesType
            Select New NameValuePair(Of Guid) With {.Value = x.TypUID, .Image = symbol, .Name = x.Bezeichnung}).ToListAsync

        types.Insert(0, New NameValuePair(Of Guid)("Keiner", Guid.Empty))

        Return types
    End Function

#End Region

End Class

End Namespace
