' Loads the money accounts and booking accounts offered in the import, and reloads the booking
' states after they are edited. Each loader opens its own context from _contextFactory and first
' reads the visibility level of the current user's employment. It then returns name/value pairs
' that carry color, label and id.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Common

Namespace Importe.RechnungsManager
Partial Public Class RechnungsManagerImportViewModel
    Inherits ViewModelBase

    Private Async Function GetMoneyAccounts() As Task(Of IEnumerable(Of NameValuePair(Of Guid)))
        Using Dbx = _contextFactory.Invoke
            Dbx.Database.Connection.Open()
            ' A null filter becomes an empty array so Contains can run. With an empty filter, only
            ' accounts without a business can match.
            Dim filterBusinesses As Guid() = If(Me._filterBusinesses, New Guid() {})
            Dim userSichtbarkeit As Integer
            ' If no employment row matches, FirstOrDefaultAsync yields 0, so only accounts with
            ' visibility level 0 or lower pass.
            userSichtbarkeit = Await Dbx.FST_BenutzerSet.Where(Function(x) x.BeschäftigungUID = _userEmploymentUID).Join(Dbx.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID, Function(y) y.BeschäftigungUID,
                                                              Function(x, y) y.Sichtbarkeitsberechtigung).FirstOrDefaultAsync

            ' AndAlso binds tighter than OrElse. An account passes if its business is Guid.Empty,
            ' or if its business is in the filter and its level is within the user's.
            Return Await Dbx.GeldkontenSet.Where(Function(x) x.BetriebUID = Guid.Empty OrElse filterBusinesses.Contains(x.BetriebUID) AndAlso x.Sichtbarkeitslevel <= userSichtbarkeit).OrderBy(Function(x) x.KontoNr).ThenBy(Function(x) x.Bezeichnung).Select(Function(y) New NameValuePair(Of Guid)() With {.Color = y.Farbe, .Name = y.Bezeichnung, .Value = y.GeldkontoUID}).ToListAsync
        End Using
    End Function

    Private Async Function GetAvailableBookingAccounts() As Task(Of IEnumerable(Of NameValuePair(Of Guid)))
        Using Dbx = _contextFactory.Invoke()
            Dbx.Database.Connection.Open()
            Dim userSichtbarkeit As Integer
            userSichtbarkeit = Await Dbx.FST_BenutzerSet.Where(Function(x) x.BeschäftigungUID = _userEmploymentUID).Join(Dbx.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID, Function(y) y.BeschäftigungUID,
                                                              Function(x, y) y.Sichtbarkeitsberechtigung).FirstOrDefaultAsync

            ' Only active booking accounts are returned, and they come back without any ordering.
            Return Await Dbx.KontenSet.Where(Function(x) x.Aktiv AndAlso x.Sichtbarkeitslevel <= userSichtbarkeit).Select(Function(y) New NameValuePair(Of Guid)() With {.Color = y.Farbe, .Name = y.Bezeichnung, .Value = y.BuchungskontoUID}).ToListAsync
        End Using
    End Function

    Public Async Function EditStatesAsync() As Task
        ' Returns early when no command is set or EditStates does not return True, so the states
        ' are reloaded only after a confirmed edit.
        If Not If(_editStatesCommand?.EditStates(StatuswerteTypen.Lohnabrechnung_Kommentar_Importfehler_Typ), False) Then Return
        Try
            Me.IsBusy = True
            Me.BookingStates = Await GetBookingStates()
        Catch ex As Exception
            Me._exceptionHandler?.HandleException("Fehler beim Laden der Statuswerte", ex, "EditStatesAsync")
        Finally
            Me.IsBusy = False
        End Try
    End Function
End Class
End Namespace
