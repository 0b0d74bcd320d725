Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard

Namespace Infoboard
Partial Public Class PresencesRepository
    Implements IPresencesRepository

    ''' <summary>
    ''' Each call creates its own context from this factory and disposes it before returning.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Function GetPresences(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), showGone As Boolean) As IEnumerable(Of PresenceListEntry) Implements IPresencesRepository.GetPresences
        If businesses Is Nothing Then Throw New ArgumentNullException(NameOf(businesses))
        If departments Is Nothing Then Throw New ArgumentNullException(NameOf(departments))

        Using entities = _contextFactory.Invoke
            entities.SetAsReadOnly

            ' Opening the connection by hand lets both employment lookups reuse it instead of
            ' Entity Framework opening and closing it per query.
            entities.Database.Connection.Open

            Dim result = GetPresentEmployments(entities, businesses, departments)
            If showGone Then result.AddRange(GetGoneEmployments(entities, businesses, departments))

            ' An employment with any break entry keeps only its break entries, e.g. a present
            ' entry plus a break entry for one employment leaves just the break entry.
            Dim breakEmploymentsUid As New HashSet(Of Guid)(result.Where(Function(x) x.IsInBreak).Select(Function(x) x.EmploymentUID).Distinct)

            Dim filteredResult As New List(Of PresenceListEntry)

            For i As Integer = 0 To result.Count - 1
                Dim item = result(i)
                If Not breakEmploymentsUid.Contains(item.EmploymentUID) OrElse item.IsInBreak Then
                    filteredResult.Add(item)
                End If
            Next
            Return filteredResult
        End Using
    End Function
End Class
End Namespace
