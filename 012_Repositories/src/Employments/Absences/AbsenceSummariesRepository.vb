' Totals absence amounts per absence reason for one employment over a date range. The public
' method opens a read-only context and passes it to the private overload. That overload runs one
' joined query of absences and their reasons, then groups the rows in memory by reason. Each
' reason's total is split by absence status into requested, approved and declined.
Imports Models.Employments.Absences
Imports HumanResourcesEnums
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports ExtensionMethods.Linq

Namespace Employments.Absences
    <RepositoryComponent>
    Public Class AbsenceSummariesRepository
        Implements IAbsenceSummariesRepository

        ''' <summary>
        ''' Called once per public query, so each call gets its own context, which is disposed when
        ''' that call ends.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' A null factory fails here at construction instead of at the first query.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory

        End Sub

        Public Function GetReasonSummaries(employmentId As Guid,
                                           intervalStart As Date,
                                           intervalEnd As Date,
                                           Optional reasonTypes As IEnumerable(Of FehlgrundTyp) = Nothing,
                                           Optional getDeleted As Boolean = False) As IList(Of AbsenceReasonSummary) _
            Implements IAbsenceSummariesRepository.GetReasonSummaries

            Using context As Entities = _contextFactory().SetAsReadOnly()
                ' The private overload builds the result list before the Using block disposes the
                ' context, so the returned list no longer needs the context.
                context.Database.Connection.Open()
                Return GetReasonSummaries(context, employmentId, intervalStart, intervalEnd, reasonTypes, getDeleted)
            End Using

        End Function

        Private Function GetReasonSummaries(context As Entities,
                                           employmentId As Guid,
                                           intervalStart As Date,
                                           intervalEnd As Date,
                                           Optional reasonTypes As IEnumerable(Of FehlgrundTyp) = Nothing,
                                           Optional getDeleted As Boolean = False) As IList(Of AbsenceReasonSummary)

            ' Nothing means no type filter. An empty sequence is still a filter, so no reason
            ' matches and the result is empty.
            Dim hasTypeFilter As Boolean = reasonTypes IsNot Nothing
            ' Each enum value is cast to Integer so that Contains can be compared with the integer
            ' Typ column inside the query.
            Dim typesInteger As Integer() = If(hasTypeFilter, reasonTypes.Cast(Of Integer).ToArray, {})

            ' Both interval ends are inclusive and test only StartDatum, so an absence starting on
            ' intervalEnd counts even if it runs past it. Rows with status -1 are dropped unless
            ' getDeleted is set.
            Dim result = (From absence In context.ADR_FehlzeitenSet
                          Join reason In context.FST_FehlgründeSet On absence.FehlgrundUID Equals reason.FehlgrundUID
                          Where absence.BeschäftigungUID = employmentId AndAlso
                                absence.StartDatum >= intervalStart AndAlso
                                absence.StartDatum <= intervalEnd AndAlso
                                (Not hasTypeFilter OrElse typesInteger.Contains(reason.Typ)) AndAlso
                                (getDeleted OrElse absence.Status <> -1)
                          Select New With {absence, reason})

            Dim items = result.ToList

            Dim reasonTable As New Dictionary(Of Guid, AbsenceReasonSummary)
            Dim summary As AbsenceReasonSummary = Nothing

            For Each item In items


                ' The first absence for a reason creates its summary from the reason's data, and
                ' later absences for that reason add to the same entry.
                If Not reasonTable.TryGetValue(item.reason.FehlgrundUID, summary) Then
                    summary = New AbsenceReasonSummary With {
                        .ReasonId = item.reason.FehlgrundUID,
                        .EmploymentId = employmentId,
                        .Name = item.reason.Bezeichnung,
                        .Color = item.reason.Farbe,
                        .ReasonType = item.reason.Typ,
                        .SortId = item.reason.SortId
                    }
                    reasonTable.Add(item.reason.FehlgrundUID, summary)
                End If

                ' The amount comes from the reason's Fehltag, not from the absence. For example,
                ' three approved absences whose reason has Fehltag 1 give Approved = 3. Other
                ' statuses add nothing, but the reason still gets a summary.
                Select Case item.absence.Status
                    Case FehlzeitenStatus.Requested
                        summary.Requested += item.reason.Fehltag
                    Case FehlzeitenStatus.Approved
                        summary.Approved += item.reason.Fehltag
                    Case FehlzeitenStatus.Declined
                        summary.Declined += item.reason.Fehltag
                End Select
            Next

            ' No sort is applied here; SortId is carried on each summary for ordering.
            Return reasonTable.Values.ToList

        End Function

    End Class
End Namespace
