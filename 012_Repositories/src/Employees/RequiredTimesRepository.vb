' Loads the required-time rows for a set of employments within a date range and maps each row into
' a RequiredTime model, using a new data context for every call.
Imports Lorvator

Namespace Employees

Public Class RequiredTimesRepository
    Implements Models.Employees.IRequiredTimesRepository

    ''' <summary>
    ''' Called once per query, so no context is held or shared between calls.
    ''' </summary>
    Private _contextFactory As Func(Of DataModels.HumanResources.Entities)

    Public Sub New(contextFactory As Func(Of DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        Me._contextFactory = contextFactory
    End Sub

    Public Function GetRequiredTimes(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Models.Employees.RequiredTime) Implements Models.Employees.IRequiredTimesRepository.GetRequiredTimes
        ' A null id list returns an empty result without querying, while an empty list still
        ' queries and matches nothing.
        If employmentIds Is Nothing Then Return {}

        Using context As DataModels.HumanResources.Entities = _contextFactory.Invoke()
            ' Both bounds are inclusive, so an equal start and end return that one day's rows.
            ' ToList runs the query before the Using block disposes the context.
            Return (From requirement In context.ADR_SollzeitenSet
                    Where employmentIds.Contains(requirement.BeschäftigungUID) _
                       AndAlso requirement.Datum >= intervalStart _
                       AndAlso requirement.Datum <= intervalEnd
                    Select New Models.Employees.RequiredTime With {
                        .AbsenceSpecificationDays = requirement.FehlVorgabeTage,
                        .AbsenceSpecificationHours = requirement.FehlVorgabeStunden,
                        .Day = requirement.Datum,
                        .EmploymentUID = requirement.BeschäftigungUID,
                        .RequiredDays = requirement.SollTage,
                        .RequiredHours = requirement.SollStunden
                    }).ToList()
        End Using
    End Function

End Class

End Namespace
