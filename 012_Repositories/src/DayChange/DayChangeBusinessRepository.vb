' Reads the Business rows whose Storno flag is false and maps them to Business models.
' GetBusinesses creates a fresh context from the injected factory on each call, calls
' SetAsReadOnly, and opens the connection. It then filters the private query by the requested ids
' and fills the list before the context is disposed.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.DayChange

Namespace DayChange
Public Class DayChangeBusinessRepository
    Implements IDayChangeBusinessRepository

    Private _contextFactory As Func(Of Entities)

#Region "Constructors"

    Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

#End Region

#Region "Methods"

    Public Function GetBusinesses(businessIds As IEnumerable(Of Guid)) As IEnumerable(Of Business) Implements IDayChangeBusinessRepository.GetBusinesses

        Using context As Entities = _contextFactory.Invoke()
            context.SetAsReadOnly
            context.Database.Connection.Open()

            ' ToList runs the query while the context is still alive, because a lazy query
            ' returned from the Using block would fail once it is disposed. Contains becomes an IN
            ' filter, so an empty id list gives an empty result.
            Return GetBusinesses(context).Where(Function(s) businessIds.Contains(s.BusinessUID)).ToList()
        End Using
    End Function

    ''' <summary>
    ''' The query stays IQueryable so the caller's id filter joins it in one SQL statement.
    ''' </summary>
    Private Function GetBusinesses(context As Entities) As IQueryable(Of Business)
        Return context.FST_BetriebeSet.
                Where(Function(x) Not x.Storno).
                Select(Function(x) New Business With {
                    .BusinessUID = x.BetriebUID,
                    .Color = x.Farbe,
                    .DayChangeTime = x.Tageswechsel,
                    .DayChangeTyp = x.TageswechselTyp,
                    .LongName = x.Bezeichnung,
                    .ShortName = x.Kürzel
                })
    End Function

#End Region

End Class
End Namespace
