' Read-only access to absences, each joined with its absence reason and projected into an Absence.
' GetAbsences builds the shared query, and GetItem and GetItems filter it and materialize the
' results inside a context created for that call and disposed afterwards.
Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard
Imports Models
Imports Models.Repositories

Namespace Infoboard
Public Class AbsencesRepository
    Implements IGenericReadOnlyRepository(Of Models.Infoboard.Absence, Guid)

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

        _contextFactory = contextFactory
    End Sub

    Public Function GetItem(id As Guid) As Absence Implements IGenericReadOnlyRepository(Of Absence, Guid).GetItem
        Using context = _contextFactory.Invoke
            ' The result is materialized before the Using block disposes the context, and Nothing
            ' is returned when no absence has this ID.
            Return GetAbsences(context) _
                .FirstOrDefault(Function(x) x.AbsenceUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of Absence)) As IEnumerable(Of Absence) Implements IGenericReadOnlyRepository(Of Absence, Guid).GetItems
        If query Is Nothing Then Throw New ArgumentNullException("query")

        Using context = _contextFactory.Invoke
            ' ToList runs the filtered query while the context is still open, so callers receive a
            ' finished list rather than a query tied to a disposed context.
            Return GetAbsences(context) _
                .Where(query.AsExpression) _
                .ToList()
        End Using
    End Function

    ''' <summary>
    ''' Because this is an inner join, absences whose reason row is missing are left out. Day holds
    ''' only the start date, and the stored status and type values are cast to their enums.
    ''' </summary>
    Private Function GetAbsences(context As Entities) As IQueryable(Of Absence)
        Return From absence In context.ADR_FehlzeitenSet
               Join reason In context.FST_FehlgründeSet On absence.FehlgrundUID Equals reason.FehlgrundUID
               Select New Absence With {
                    .AbsenceUID = absence.FehlzeitUID,
                    .Day = absence.StartDatum,
                    .EmploymentUID = absence.BeschäftigungUID,
                    .ReasonColor = reason.Farbe,
                    .ReasonShortname = reason.Kürzel,
                    .ReasonType = CType(reason.Typ, HumanResourcesEnums.FehlgrundTyp),
                    .State = CType(absence.Status, HumanResourcesEnums.FehlzeitenStatus)
                }
    End Function
End Class
End Namespace
