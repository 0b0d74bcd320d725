' Declares one planning query that returns plans grouped by activity for a filter.
Imports System.Linq.Expressions

Namespace Planning
    Public Enum GroupTypes
        Employment
    End Enum

    Public Interface IPlanningRepository
        Function GetPlansGroupedByActivity(filter As FilterParameter) As IList(Of Group)
    End Interface

End Namespace
