' Builds a filter that selects absences for a given set of employments within a date range. The
' constructor stores the inputs, and AsExpression returns them as a predicate that a repository
' can apply.
Imports System.Linq.Expressions
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard.Queries

    Public Class AbsencesQuery
        Implements IQuery(Of Absence)

        Private _employmentUIDs As IEnumerable(Of Guid)
        Private _endDay As Date
        Private _startDay As Date

        Public Sub New(employmentUIDs As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date)

            ' A null list becomes empty, so the filter then matches no absence. ToList copies the
            ' sequence, so later changes to the caller's source don't alter this query.
            _employmentUIDs = If(employmentUIDs, {}).ToList()
            _startDay = intervalStart
            _endDay = intervalEnd

        End Sub

        ''' <summary>
        ''' The lambda reads the stored fields when it is evaluated.
        ''' </summary>
        Public Function AsExpression() As Expression(Of Func(Of Absence, Boolean)) Implements IQuery(Of Absence).AsExpression

            ' Both range ends are inclusive; declined and cancelled absences are always left out.
            Return Function(x) _employmentUIDs.Contains(x.EmploymentUID) AndAlso x.Day >= _startDay AndAlso x.Day <= _endDay AndAlso x.State <> HumanResourcesEnums.FehlzeitenStatus.Abgelehnt AndAlso x.State <> HumanResourcesEnums.FehlzeitenStatus.Storniert

        End Function

    End Class

End Namespace
