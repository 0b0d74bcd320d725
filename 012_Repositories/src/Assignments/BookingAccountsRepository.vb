' Reads booking accounts for a set of companies and maps them to Assignment.BookingAccount
' objects. The public GetAccounts builds a filter from the companies, the inactive flag and the
' visibility level. The private overload then opens a fresh context, applies the filter and builds
' the list.
Imports System.Linq.Expressions
Imports Lorvator.DataModels
Imports HumanResourcesEnums
Imports Models

Namespace Assignments

    Public Class BookingAccountsRepository
        Implements Models.Assignment.IBookingAccountsRepository

        ''' <summary>
        ''' Each query creates its own context and disposes it when done.
        ''' </summary>
        Private _contextFactory As Func(Of HumanResources.Entities)

        Public Sub New(contextFactory As Func(Of HumanResources.Entities))

            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            Me._contextFactory = contextFactory

        End Sub

        Public Function GetAccounts(companies As IEnumerable(Of Guid), visibilityLevel As Sichtbarkeitslevel, Optional getInactive As Boolean = False) As IList(Of Assignment.BookingAccount) Implements Assignment.IBookingAccountsRepository.GetAccounts

            ' Null or empty input returns an empty array without touching the database.
            If companies Is Nothing OrElse companies.Count = 0 Then
                Return {}
            End If

            ' Accounts with an empty company id match every request; with visibilityLevel 2,
            ' accounts at levels up to 2 are included.
            Dim query As Expression(Of Func(Of HumanResources.Konten, Boolean)) =
                    Function(x) (x.FirmaUID = Guid.Empty OrElse companies.Contains(x.FirmaUID)) AndAlso
                                (getInactive OrElse x.Aktiv) AndAlso
                                x.Sichtbarkeitslevel <= visibilityLevel

            Return GetAccounts(query)

        End Function

        Private Function GetAccounts(query As Expression(Of Func(Of HumanResources.Konten, Boolean))) As IList(Of Assignment.BookingAccount)

            Using ctx = Me._contextFactory.Invoke()
                ' ToList runs inside Using so the query executes before the context is disposed.
                Return (From x In ctx.KontenSet.Where(query)
                        Select New Assignment.BookingAccount With {
                        .AccountNumber = x.KontoNr,
                        .CategoryId = x.KategorieUID,
                        .Color = x.Farbe,
                        .GroupId = x.GruppeUID,
                        .Id = x.BuchungskontoUID,
                        .Name = x.Bezeichnung,
                        .SortId = x.SortId}).ToList()
            End Using

        End Function

    End Class

End Namespace
