' Queries locally held plans, either by event and interval or by a predicate passed as an
' expression tree.
Imports System.Linq.Expressions

Namespace Plans
    Public Interface IPlansLocalStorage

        Function GetLocalEventPlans(eventId As Guid, intervalStart As Date, intervalEnd As Date) As IList(Of Plan)

        Function GetLocalPlans(query As Expression(Of Func(Of Plan, Boolean))) As IList(Of Plan)

    End Interface
End Namespace
